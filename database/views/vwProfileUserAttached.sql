-- The profiles each user is attached to.
CREATE VIEW vwProfileUserAttached AS
SELECT u.User_Name_VC, p.Profile_ID, p.Profile_Name_VC, p.Profile_Type_IN
FROM Profile_User_T u INNER JOIN Profile_T p ON p.Profile_ID = u.Profile_ID;
