-- Days (month and day of month) on which the best-way calendar shows no deliveries.
CREATE TABLE Best_Way_NonDelivery_Days_T (
    Month INT,
    Day INT,
    Description_VC VARCHAR(50)
);
