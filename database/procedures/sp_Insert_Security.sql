-- Creates an EMS user with the rights WebView gives an auto-created user (CData.InsertNewUser).
CREATE PROCEDURE sp_Insert_Security
    @UserName VARCHAR(50), @Password VARCHAR(50), @HelpFlag BIT, @PieceCountFlag BIT, @USPSFlag BIT, @UPSFlag BIT,
    @FedExGroundFlag BIT, @FedExAirFlag BIT, @AirborneFlag BIT, @OtherCarrierFlag BIT, @InquiryFlag BIT, @VoidFlag BIT,
    @ReportsFlag BIT, @DataManagerFlag BIT, @UserSetupFlag BIT, @ShipInfoFlag BIT, @QuickOpenCloseFlag BIT, @OpenCloseFlag BIT,
    @LetterCountFlag BIT, @PrintLabelsFlag BIT, @DifferntialWeightFlag BIT, @RecordFlag BIT, @AutoLogoff BIT, @AutoInterval INT,
    @PromptsProcessFlag BIT, @ConnectivityFlag BIT, @UserItems BIT, @AccountItems BIT, @AllItems BIT, @GroupItems BIT,
    @UserGroup VARCHAR(50), @GroupException BIT, @CollectorUserID SMALLINT,
    @Message VARCHAR(300) OUTPUT
AS
IF EXISTS (SELECT 1 FROM Security_T WHERE User_Name_VC = @UserName)
BEGIN
    SET @Message = 'User Name already exists^sp_Insert_Security';
    RETURN 1;
END
INSERT INTO Security_T (User_Name_VC, User_Password_BN, USPS_Flag_BT, UPS_Flag_BT, FedEx_Ground_Flag_BT, FedEx_Air_Flag_BT, Inquiry_Flag_BT, All_Items_BT, User_Group_VC)
VALUES (@UserName, @Password, @USPSFlag, @UPSFlag, @FedExGroundFlag, @FedExAirFlag, @InquiryFlag, @AllItems, @UserGroup);
SET @Message = '';
RETURN 0;
