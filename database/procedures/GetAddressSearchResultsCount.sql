-- The number of ship-tos GetAddressSearchResultsSorted pages through.
CREATE PROCEDURE GetAddressSearchResultsCount
    @SearchValue VARCHAR(50), @SearchBy INT, @MatchBy INT, @UserName VARCHAR(50)
AS
SELECT COUNT(*) FROM Address_Book_T
WHERE (@SearchValue IS NULL OR @SearchValue = '' OR (@MatchBy = 0 AND CASE WHEN @SearchBy = 0 THEN Ship_To_Number_VC ELSE Ship_To_Name_VC END LIKE '%' || @SearchValue || '%') OR (@MatchBy = 1 AND CASE WHEN @SearchBy = 0 THEN Ship_To_Number_VC ELSE Ship_To_Name_VC END LIKE @SearchValue || '%') OR (@MatchBy = 2 AND CASE WHEN @SearchBy = 0 THEN Ship_To_Number_VC ELSE Ship_To_Name_VC END = @SearchValue))
  AND (@UserName = 'ADMIN' OR IFNULL(Available_To_Name_VC, '') = '' OR Available_To_Name_VC = @UserName);
