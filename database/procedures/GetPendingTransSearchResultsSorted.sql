-- One page of the submitted request-to-ship transactions (the page's and auto mode's, whatever Pending_BT) between the two dates, the user's own or (@AllUsers) everyone's.
CREATE PROCEDURE GetPendingTransSearchResultsSorted
    @UserName VARCHAR(50), @AllUsers BIT, @StartTransDate DATETIME, @EndTransDate DATETIME,
    @SortExpression VARCHAR(50), @StartRowIndex INT, @MaximumRows INT
AS
SELECT Trans_ID, System_Date_Time_DT, Carrier_Name_VC, Class_VC, Ship_To_Name_VC, Ship_To_City_VC, Ship_To_State_VC, Ship_To_Zip_Code_VC, Total_Charges_MN, Tracking_Number_VC, Machine_Operator_VC
FROM vwRTSTransactions
WHERE (@AllUsers = 1 OR Machine_Operator_VC = @UserName)
  AND System_Date_Time_DT >= @StartTransDate AND System_Date_Time_DT <= @EndTransDate
ORDER BY CASE WHEN @SortExpression = 'Ship_To_Name_VC' THEN Ship_To_Name_VC END,
  CASE WHEN @SortExpression = 'Ship_To_Name_VC DESC' THEN Ship_To_Name_VC END DESC,
  CASE WHEN @SortExpression = 'Trans_ID' THEN Trans_ID END,
  Trans_ID DESC
LIMIT @MaximumRows OFFSET @StartRowIndex;
