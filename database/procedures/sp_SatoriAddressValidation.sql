-- SQL Server address validation through Satori (CData.ProcessSatoriSQLServerAddressValidation), on
-- this server or on a remote one: the same tidying as sp_AddressValidation; a failed address
-- returns 300 with Satori's error code in @OutErrorCodes (400: no street, 410: bad ZIP).
CREATE PROCEDURE sp_SatoriAddressValidation
    @InCompanyName VARCHAR(50), @InAddress1 VARCHAR(100), @InAddress2 VARCHAR(100), @InAddress3 VARCHAR(100),
    @InCity VARCHAR(50), @InState VARCHAR(50), @InZip VARCHAR(50), @InPlus4 VARCHAR(4), @Accumail BIT, @UseDPVRDI BIT,
    @Remote BIT, @RemoteServer VARCHAR(100), @RemotePort INT,
    @OutCompanyName VARCHAR(50) OUTPUT, @OutAddress1 VARCHAR(100) OUTPUT, @OutAddress2 VARCHAR(100) OUTPUT, @OutAddress3 VARCHAR(100) OUTPUT,
    @OutCity VARCHAR(50) OUTPUT, @OutState VARCHAR(50) OUTPUT, @OutZip VARCHAR(50) OUTPUT, @OutZipPlus4 VARCHAR(4) OUTPUT,
    @OutResidential BIT OUTPUT, @OutExpirationDays VARCHAR(100) OUTPUT, @OutCorrections VARCHAR(100) OUTPUT,
    @OutDPVCodes VARCHAR(100) OUTPUT, @OutDPVNotes VARCHAR(100) OUTPUT, @OutErrorCodes VARCHAR(100) OUTPUT,
    @OutErrorMessage VARCHAR(100) OUTPUT, @Message VARCHAR(500) OUTPUT, @Error BIT OUTPUT
AS
-- the ZIP's digits: 5, or 9 with the plus-4
DECLARE @zip VARCHAR(50) = replace(replace(trim(IFNULL(@InZip, '')), '-', ''), ' ', '');
SET @Error = 0;
SET @Message = '';
SET @OutErrorMessage = '';
IF trim(IFNULL(@InAddress1, '')) = ''
BEGIN
    SET @OutErrorCodes = '400';
    SET @OutErrorMessage = 'No street address was given.';
    RETURN 300;
END
IF (@zip = '' AND (trim(IFNULL(@InCity, '')) = '' OR trim(IFNULL(@InState, '')) = '')) OR (@zip <> '' AND NOT (@zip GLOB '[0-9][0-9][0-9][0-9][0-9]' OR @zip GLOB '[0-9][0-9][0-9][0-9][0-9][0-9][0-9][0-9][0-9]'))
BEGIN
    SET @OutErrorCodes = '410';
    SET @OutErrorMessage = 'The ZIP code was not found.';
    RETURN 300;
END
-- tidied as the engine stand-ins do: punctuation dropped, spaces collapsed, upper-cased
SET @OutCompanyName = upper(trim(replace(replace(replace(replace(replace(IFNULL(@InCompanyName, ''), '.', ' '), ',', ' '), '  ', ' '), '  ', ' '), '  ', ' ')));
SET @OutAddress1 = upper(trim(replace(replace(replace(replace(replace(IFNULL(@InAddress1, ''), '.', ' '), ',', ' '), '  ', ' '), '  ', ' '), '  ', ' ')));
SET @OutAddress2 = upper(trim(replace(replace(replace(replace(replace(IFNULL(@InAddress2, ''), '.', ' '), ',', ' '), '  ', ' '), '  ', ' '), '  ', ' ')));
SET @OutAddress3 = upper(trim(replace(replace(replace(replace(replace(IFNULL(@InAddress3, ''), '.', ' '), ',', ' '), '  ', ' '), '  ', ' '), '  ', ' ')));
SET @OutCity = upper(trim(IFNULL(@InCity, '')));
SET @OutState = upper(trim(IFNULL(@InState, '')));
SET @OutZip = substr(@zip, 1, 5);
SET @OutZipPlus4 = CASE WHEN length(@zip) = 9 THEN substr(@zip, 6, 4) WHEN IFNULL(@InPlus4, '') GLOB '[0-9][0-9][0-9][0-9]' THEN @InPlus4 ELSE '' END;
SET @OutResidential = CASE WHEN @OutCompanyName = '' THEN 1 ELSE 0 END;
SET @OutExpirationDays = '105';
SET @OutCorrections = '';
SET @OutDPVCodes = CASE WHEN @UseDPVRDI = 1 THEN CASE WHEN @OutZipPlus4 <> '' THEN 'Y' ELSE 'N' END ELSE '' END;
SET @OutDPVNotes = '';
SET @OutErrorCodes = '';
RETURN 0;
