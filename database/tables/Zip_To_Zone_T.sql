-- Carrier zones between an origin (first three ZIP digits) and a destination (first three
-- digits, or the full five for 967, 968 and 995-999), and the ground transit days that
-- GetAllRatesAndTimes answers for the best-way calendar.
CREATE TABLE Zip_To_Zone_T (
    Origin_Zip_VC VARCHAR(5) COLLATE NOCASE,
    Destination_Zip_VC VARCHAR(5) COLLATE NOCASE,
    USPS_SI SMALLINT,
    UPS_Ground_SI SMALLINT,
    UPS_Next_Day_SI SMALLINT,
    UPS_2_Day_SI SMALLINT,
    UPS_3_Day_SI SMALLINT,
    UPS_2_Day_AM_SI SMALLINT,
    UPS_Next_Day_Saver_SI SMALLINT,
    FedEx_Ground_SI SMALLINT,
    FedEx_Express_SI SMALLINT,
    DHL_SI SMALLINT,
    UPS_Ground_Transit_SI SMALLINT,
    FedEx_Ground_Transit_SI SMALLINT,
    USPS_Media_Transit_SI SMALLINT,
    USPS_Parcel_Post_Transit_SI SMALLINT,
    USPS_Priority_Transit_SI SMALLINT,
    USPS_First_Class_Transit_SI SMALLINT,
    DHL_Ground_Transit_SI SMALLINT
);
