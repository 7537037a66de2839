' Declares the handler signatures for GETNEWS, GETVERSIONINFO and GETUPDATES completion, each
' taking the sender and that operation's own completed-event arguments type.
Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ssUpdates
    
    ''' <summary>
    ''' Each operation has a distinct arguments type, so one handler method cannot serve two of
    ''' these delegates.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub GETNEWSCompletedEventHandler(ByVal sender As Object, ByVal e As GETNEWSCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub GETVERSIONINFOCompletedEventHandler(ByVal sender As Object, ByVal e As GETVERSIONINFOCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub GETUPDATESCompletedEventHandler(ByVal sender As Object, ByVal e As GETUPDATESCompletedEventArgs)
    
End Namespace
