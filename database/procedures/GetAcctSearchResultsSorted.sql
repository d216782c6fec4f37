-- One page of the accounts of a level whose number (@SearchBy 0) or name (1) contains (@MatchBy 0),
-- starts with (1) or is (2) @SearchValue; with @AcctProfile only those in the user's account
-- profile. @SortExpression is a column name, with DESC for the other way.
CREATE PROCEDURE GetAcctSearchResultsSorted
    @SearchValue VARCHAR(128), @SearchBy INT, @MatchBy INT, @AcctLevel INT, @AcctProfile BIT, @UserName VARCHAR(50),
    @SortExpression VARCHAR(50), @StartRowIndex INT, @MaximumRows INT
AS
SELECT Acct_Number_VC, Acct_Name_VC FROM Account_T
WHERE Acct_Level_IN = @AcctLevel AND (@SearchValue IS NULL OR @SearchValue = '' OR (@MatchBy = 0 AND CASE WHEN @SearchBy = 0 THEN Acct_Number_VC ELSE Acct_Name_VC END LIKE '%' || @SearchValue || '%') OR (@MatchBy = 1 AND CASE WHEN @SearchBy = 0 THEN Acct_Number_VC ELSE Acct_Name_VC END LIKE @SearchValue || '%') OR (@MatchBy = 2 AND CASE WHEN @SearchBy = 0 THEN Acct_Number_VC ELSE Acct_Name_VC END = @SearchValue))
  AND (@AcctProfile = 0 OR Acct_Number_VC IN (SELECT Acct_Number_VC FROM vwProfileDBIAccountByUser WHERE User_Name_VC = @UserName))
ORDER BY CASE WHEN @SortExpression = 'Acct_Name_VC' THEN Acct_Name_VC END,
  CASE WHEN @SortExpression = 'Acct_Name_VC DESC' THEN Acct_Name_VC END DESC,
  CASE WHEN @SortExpression = 'Acct_Number_VC DESC' THEN Acct_Number_VC END DESC,
  Acct_Number_VC
LIMIT @MaximumRows OFFSET @StartRowIndex;
