-- Address validation set-up: the tool (AV_Options_IN), its database type, and the remote
-- validation servers (AVRemote_T; software 4 with NetView_BT = 1 is a Satori server).
CREATE TABLE AVOptions_T (
    AV_Options_IN INT,
    AV_Database_Options_IN INT
);
CREATE TABLE AVRemote_T (
    Server_Name_VC VARCHAR(100) COLLATE NOCASE,
    Port_Number_IN INT,
    Address_Validation_Software_IN INT,
    NetView_BT BIT
);
