-- UPS air commit times by destination ZIP as hhmm text ('2400' and its multiples: end of day,
-- '': not available): next day, Saturday next day, early AM, Saturday early AM, second day.
CREATE TABLE UPS_Air_Time_T (
    Zip_Code_VC VARCHAR(5) COLLATE NOCASE,
    NDA_Time_VC VARCHAR(10), SAT_NDA_Time_VC VARCHAR(10),
    EAM_Time_VC VARCHAR(10), SAT_EAM_Time_VC VARCHAR(10),
    TDA_Time_VC VARCHAR(10)
);
