INSERT INTO City_State_Reference_T (Zip_Code_VC, City_Name_VC, State_VC) VALUES ('62701', 'SPRINGFIELD', 'IL');
INSERT INTO City_State_Reference_T (Zip_Code_VC, City_Name_VC, State_VC) VALUES ('43215', 'COLUMBUS', 'OH');
INSERT INTO City_State_Reference_T (Zip_Code_VC, City_Name_VC, State_VC) VALUES ('90210', 'BEVERLY HILLS', 'CA');
