<%@ Application Inherits="RentaRa.Global_asax" Language="VB" %>
