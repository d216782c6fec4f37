-- The number of submitted request-to-ship transactions that GetPendingTransSearchResultsSorted pages through.
CREATE PROCEDURE GetPendingTransSearchResultsCount
    @UserName VARCHAR(50), @AllUsers BIT, @StartTransDate DATETIME, @EndTransDate DATETIME
AS
SELECT COUNT(*) FROM vwRTSTransactions
WHERE (@AllUsers = 1 OR Machine_Operator_VC = @UserName)
  AND System_Date_Time_DT >= @StartTransDate AND System_Date_Time_DT <= @EndTransDate;
