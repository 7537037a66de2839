' Declares the handler signatures for SUBSCRIBE and GETDATA completion, each taking the sender and
' that call's own completed-event arguments type.
Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ssMonitorClient
    
    ''' <summary>
    ''' A handler must match this signature exactly, so it never receives GETDATA's arguments.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub SUBSCRIBECompletedEventHandler(ByVal sender As Object, ByVal e As SUBSCRIBECompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub GETDATACompletedEventHandler(ByVal sender As Object, ByVal e As GETDATACompletedEventArgs)
    
End Namespace
