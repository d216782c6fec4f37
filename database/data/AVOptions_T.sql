-- Address validation through Accumail (tool 3), and the remote validation server (the 001 host)
-- on 127.0.0.1.
INSERT INTO AVOptions_T (AV_Options_IN, AV_Database_Options_IN) VALUES (3, 0);
INSERT INTO AVRemote_T (Server_Name_VC, Port_Number_IN, Address_Validation_Software_IN, NetView_BT) VALUES ('127.0.0.1', 8085, 1, 0);
