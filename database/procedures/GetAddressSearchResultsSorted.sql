-- One page of the ship-tos whose number (@SearchBy 0) or name (1) contains (@MatchBy 0), starts
-- with (1) or is (2) @SearchValue, among those available to everyone or to @UserName (ADMIN sees all).
CREATE PROCEDURE GetAddressSearchResultsSorted
    @SearchValue VARCHAR(50), @SearchBy INT, @MatchBy INT, @UserName VARCHAR(50),
    @SortExpression VARCHAR(50), @StartRowIndex INT, @MaximumRows INT
AS
SELECT Ship_To_ID, Ship_To_Number_VC, Ship_To_Name_VC, Ship_To_Address_1_VC, Ship_To_Address_2_VC, Ship_To_Address_3_VC, Ship_To_Residential_Flag_BT, Ship_To_City_VC, Ship_To_State_VC, Ship_To_Zip_Code_VC, Ship_To_Country_VC, Ship_To_Attn_Name_VC
FROM Address_Book_T
WHERE (@SearchValue IS NULL OR @SearchValue = '' OR (@MatchBy = 0 AND CASE WHEN @SearchBy = 0 THEN Ship_To_Number_VC ELSE Ship_To_Name_VC END LIKE '%' || @SearchValue || '%') OR (@MatchBy = 1 AND CASE WHEN @SearchBy = 0 THEN Ship_To_Number_VC ELSE Ship_To_Name_VC END LIKE @SearchValue || '%') OR (@MatchBy = 2 AND CASE WHEN @SearchBy = 0 THEN Ship_To_Number_VC ELSE Ship_To_Name_VC END = @SearchValue))
  AND (@UserName = 'ADMIN' OR IFNULL(Available_To_Name_VC, '') = '' OR Available_To_Name_VC = @UserName)
ORDER BY CASE WHEN @SortExpression = 'Ship_To_Name_VC' THEN Ship_To_Name_VC END,
  CASE WHEN @SortExpression = 'Ship_To_Name_VC DESC' THEN Ship_To_Name_VC END DESC,
  CASE WHEN @SortExpression = 'Ship_To_Number_VC DESC' THEN Ship_To_Number_VC END DESC,
  Ship_To_Number_VC
LIMIT @MaximumRows OFFSET @StartRowIndex;
