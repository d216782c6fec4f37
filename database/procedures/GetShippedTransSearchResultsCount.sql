-- The number of shipped transactions that GetShippedTransSearchResultsSorted pages through.
CREATE PROCEDURE GetShippedTransSearchResultsCount
    @UserName VARCHAR(50), @AllUsers BIT, @StartTransDate DATETIME, @EndTransDate DATETIME
AS
SELECT COUNT(*) FROM vwTransactions
WHERE (@AllUsers = 1 OR Machine_Operator_VC = @UserName)
  AND System_Date_Time_DT >= @StartTransDate AND System_Date_Time_DT <= @EndTransDate;
