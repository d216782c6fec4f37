<%@ Page Language="VB" Inherits="RentaRa.ImageGenerator" %>

