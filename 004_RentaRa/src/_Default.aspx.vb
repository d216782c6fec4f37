Imports System.Data.SqlClient
Imports System.Web.Configuration
Imports EllaNex
Imports System.Web.Extensions
Imports System.Web.Script.Serialization
Imports AlvoTor


Partial Public Class _Default
    Inherits System.Web.UI.Page

    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
End Class
