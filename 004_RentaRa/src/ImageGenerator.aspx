<%@ Page Language="VB" Inherits="RentaRa.ImageGenerator" AutoEventWireup="false" %>

