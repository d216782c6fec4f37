-- The number of accounts GetAcctSearchResultsSorted pages through.
CREATE PROCEDURE GetAcctSearchResultsCount
    @SearchValue VARCHAR(128), @SearchBy INT, @MatchBy INT, @AcctLevel INT, @AcctProfile BIT, @UserName VARCHAR(50)
AS
SELECT COUNT(*) FROM Account_T
WHERE Acct_Level_IN = @AcctLevel AND (@SearchValue IS NULL OR @SearchValue = '' OR (@MatchBy = 0 AND CASE WHEN @SearchBy = 0 THEN Acct_Number_VC ELSE Acct_Name_VC END LIKE '%' || @SearchValue || '%') OR (@MatchBy = 1 AND CASE WHEN @SearchBy = 0 THEN Acct_Number_VC ELSE Acct_Name_VC END LIKE @SearchValue || '%') OR (@MatchBy = 2 AND CASE WHEN @SearchBy = 0 THEN Acct_Number_VC ELSE Acct_Name_VC END = @SearchValue))
  AND (@AcctProfile = 0 OR Acct_Number_VC IN (SELECT Acct_Number_VC FROM vwProfileDBIAccountByUser WHERE User_Name_VC = @UserName));
