-- Attentions of a ship-to with their phones and e-mails, and the ship-to's global e-mails.
CREATE TABLE Address_Book_Attention_T (
    Ship_To_ID INT,
    Attn_Name_VC VARCHAR(50) COLLATE NOCASE
);
CREATE TABLE Address_Book_Attn_Phone_T (
    Ship_To_ID INT,
    Attn_Name_VC VARCHAR(50) COLLATE NOCASE,
    Phone_Number_VC VARCHAR(25) COLLATE NOCASE,
    Phone_Extension_VC VARCHAR(25) COLLATE NOCASE,
    Fax_Number_VC VARCHAR(25) COLLATE NOCASE
);
CREATE TABLE Address_Book_Attn_Email_T (
    Ship_To_ID INT,
    Attn_Name_VC VARCHAR(50) COLLATE NOCASE,
    Attn_Email_Address_VC VARCHAR(50) COLLATE NOCASE,
    Attn_Email_Event_SI SMALLINT
);
CREATE TABLE Address_Book_Email_T (
    Ship_To_ID INT,
    Contact_Name_VC VARCHAR(50) COLLATE NOCASE,
    Email_Address_VC VARCHAR(50) COLLATE NOCASE,
    Email_Event_SI SMALLINT
);
