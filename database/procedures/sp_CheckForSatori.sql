-- Whether this server validates through Satori (CData.CheckForSatoriSQLServer): it does not; it
-- validates as Accumail or StreetRite (sp_AddressValidation).
CREATE PROCEDURE sp_CheckForSatori
    @Satori BIT OUTPUT
AS
SET @Satori = 0;
RETURN 0;
