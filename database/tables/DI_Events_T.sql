-- Enhanced DBI: the events of the shipping program that can run an integration profile.
CREATE TABLE DI_Events_T (
    Event_ID INTEGER PRIMARY KEY,
    Event_Prompt_Name_VC VARCHAR(50) COLLATE NOCASE,
    Event_Prompt_Desc_VC VARCHAR(255) COLLATE NOCASE
);
