-- Zones and ground transit days from Columbus, OH (432) to Beverly Hills, CA (902).
INSERT INTO Zip_To_Zone_T VALUES ('432', '902', 8, 8, 108, 208, 308, 248, 138, 8, 8, 8, 4, 4, 8, 7, 3, 4, 5);
