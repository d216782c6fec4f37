-- The best-way grid's international rates (CData.GetIntlBestWayRates): the UPS Worldwide Express
-- and FedEx International Priority book base rates for the destination country's zone
-- (Country_Codes_T) and the weight in whole pounds, any ounces rounding up. Classes without a
-- rate table here stay NULL, which the caller skips; USPS rates come from the rate files.
CREATE PROCEDURE GetInternationalBestWay
    @b2010Rates BIT, @canadaZip VARCHAR(6), @originState VARCHAR(2), @useUspsCommercialRates BIT, @sUserName VARCHAR(50),
    @vcOriginZip VARCHAR(5), @vcDestinationCountry VARCHAR(5), @iWeightOutside INT, @dWeightOutOzs DECIMAL, @bResidential BIT,
    @bLetter BIT, @UFDCoId VARCHAR(2), @uspsPackagingType INT, @upsIntlZone VARCHAR(4), @upsPackagingType INT,
    @FedexPackagingType INT, @DHLPackagingType INT,
    @smTUPSStandardCA MONEY OUTPUT, @smTUPSExpressCA MONEY OUTPUT, @smTUPSExpress MONEY OUTPUT, @smTUPSExpedited MONEY OUTPUT,
    @smTUPSExpeditedCA MONEY OUTPUT, @smTUPSExpressSaver MONEY OUTPUT, @smTUPSExpressPlus MONEY OUTPUT,
    @smTUPSExpressSaverCA MONEY OUTPUT, @smTFedexSGround MONEY OUTPUT, @smTFedexFirst MONEY OUTPUT,
    @smTFedexPriority MONEY OUTPUT, @smTFedexEconomy MONEY OUTPUT, @smTDHLDocument MONEY OUTPUT,
    @smTDHLPriorityExpress MONEY OUTPUT
AS
DECLARE @wt VARCHAR(10) = CAST(@iWeightOutside + CASE WHEN @dWeightOutOzs > 0 THEN 1 ELSE 0 END AS TEXT);
DECLARE @upsZone VARCHAR(5), @fedexCode VARCHAR(5);
SELECT @upsZone = UPS_Express_VC, @fedexCode = FedEx_Code_VC FROM Country_Codes_T WHERE ISO_Code_VC = @vcDestinationCountry;
SET @smTUPSExpress = (SELECT CASE @upsZone WHEN '10' THEN "10" END FROM UPS_Intl_Book_Rates_T WHERE Carrier_Class_Code_IN = 7 AND Pkg_Weight_VC = @wt);
SET @smTFedexPriority = (SELECT CASE @fedexCode WHEN 'E' THEN "E" END FROM FedEx_Intl_Book_Rates_T WHERE Carrier_Class_Code_IN = 3011 AND Pkg_Weight_VC = @wt);
RETURN 0;
