INSERT INTO Account_T (Acct_Level_IN, Acct_Number_VC, Acct_Name_VC) VALUES (1, '1000', 'Sales');
INSERT INTO Account_T (Acct_Level_IN, Acct_Number_VC, Acct_Name_VC) VALUES (1, '1010', 'Sales East');
INSERT INTO Account_T (Acct_Level_IN, Acct_Number_VC, Acct_Name_VC) VALUES (1, '2000', 'Marketing');
INSERT INTO Account_T (Acct_Level_IN, Acct_Number_VC, Acct_Name_VC) VALUES (1, '3000', 'Warehouse');
INSERT INTO Account_T (Acct_Level_IN, Acct_Number_VC, Acct_Name_VC) VALUES (2, 'P-17', 'Project 17');
