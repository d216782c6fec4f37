-- Carrier accessorial fees, one row each: UPS book fees (and shipper 0's custom UPS fees),
-- FedEx and DHL book fees. Thresholds are in pounds.
CREATE TABLE UPS_Book_Fees_T (
    Delivery_Area_Surcharge_Res_MN MONEY, Delivery_Area_Surcharge_Com_MN MONEY,
    Delivery_Area_Surcharge_Res_Ext_MN MONEY, Delivery_Area_Surcharge_Com_Ext_MN MONEY,
    Remote_Area_Surcharge_Hawaii_MN MONEY, Remote_Area_Surcharge_Alaska_MN MONEY,
    Ground_Add_Handling_Threshold_SI SMALLINT, Ground_Additional_Handling_MN MONEY,
    Next_Day_Air_Saver_Add_Handling_Threshold_SI SMALLINT, Next_Day_Air_Saver_Additional_Handling_MN MONEY,
    Second_Day_Air_Add_Handling_Threshold_SI SMALLINT, Second_Day_Air_Additional_Handling_MN MONEY,
    Three_Day_Select_Add_Handling_Threshold_SI SMALLINT, Three_Day_Select_Additional_Handling_MN MONEY,
    Second_Day_Air_AM_Add_Handling_Threshold_SI SMALLINT, Second_Day_Air_AM_Additional_Handling_MN MONEY,
    Next_Day_Early_AM_Add_Handling_Threshold_SI SMALLINT, Next_Day_Early_AM_Additional_Handling_MN MONEY,
    Saturday_Delivery_MN MONEY, Saturday_Pickup_MN MONEY, Worldwide_Express_Plus_Surcharge_MN MONEY
);
CREATE TABLE UPS_Custom_Fees_0_T (
    Delivery_Area_Surcharge_Res_MN MONEY, Delivery_Area_Surcharge_Com_MN MONEY,
    Delivery_Area_Surcharge_Res_Ext_MN MONEY, Delivery_Area_Surcharge_Com_Ext_MN MONEY,
    Remote_Area_Surcharge_Hawaii_MN MONEY, Remote_Area_Surcharge_Alaska_MN MONEY,
    Ground_Add_Handling_Threshold_SI SMALLINT, Ground_Additional_Handling_MN MONEY,
    Next_Day_Air_Saver_Add_Handling_Threshold_SI SMALLINT, Next_Day_Air_Saver_Additional_Handling_MN MONEY,
    Second_Day_Air_Add_Handling_Threshold_SI SMALLINT, Second_Day_Air_Additional_Handling_MN MONEY,
    Three_Day_Select_Add_Handling_Threshold_SI SMALLINT, Three_Day_Select_Additional_Handling_MN MONEY,
    Second_Day_Air_AM_Add_Handling_Threshold_SI SMALLINT, Second_Day_Air_AM_Additional_Handling_MN MONEY,
    Next_Day_Early_AM_Add_Handling_Threshold_SI SMALLINT, Next_Day_Early_AM_Additional_Handling_MN MONEY,
    Saturday_Delivery_MN MONEY, Saturday_Pickup_MN MONEY, Worldwide_Express_Plus_Surcharge_MN MONEY
);
CREATE TABLE FedEx_Book_Fees_T (
    Grd_Del_Area_Surcharge_Res_MN MONEY, Grd_Del_Area_Surcharge_Com_MN MONEY,
    Grd_Alaska_Rual_Deliv_70_MN MONEY, Grd_Alaska_Rual_Deliv_O70_MN MONEY,
    Air_Del_Area_Surcharge_Res_MN MONEY, Air_Del_Area_Surcharge_Com_MN MONEY, Air_Del_Area_Surcharge_Alaska_MN MONEY,
    Grd_North_Canada_Surcharge_MN MONEY, Air_Saturday_Deliv_MN MONEY, Air_Saturday_Pickup_MN MONEY
);
CREATE TABLE DHL_Book_Fees_T (Delivery_Area_Surcharge_Fee_MN MONEY, Saturday_Delivery_Fee_MN MONEY, Saturday_Pickup_Fee_MN MONEY);
