-- The FedEx SmartPost services a shipping company has enabled.
CREATE TABLE UFD_FedEx_T (
    Company_ID INT PRIMARY KEY,
    FedEx_SmartPost_StandardMail_BT BIT,
    FedEx_SmartPost_ParcelSelect_BT BIT,
    FedEx_SmartPost_BoundPrintedMatter_BT BIT,
    FedEx_SmartPost_Media_BT BIT
);
