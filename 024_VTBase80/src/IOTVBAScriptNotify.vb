Option Explicit On

Imports System.Runtime.InteropServices
Imports System

''' <summary>
''' VBAScriptNotifyName and VBAScriptNotifyPriority are read-only. VBAScriptNotifyUniqueID is
''' read/write and should return the value last set. VBAScriptChanged takes types and ProgIDs as two
''' ByRef arrays, while VBAScriptDeleted takes one of each.
''' </summary>
<Guid("D4C958EA-D3D7-481B-A267-67D124BE3AD9")>
Public Interface IOTVBAScriptNotify

   ''' <summary>
   ''' - Name of the Notification.
   ''' </summary>
   ''' <value></value>
   ''' <returns>Returned for actual Subscriber name.</returns>
   ''' <remarks></remarks>
   ReadOnly Property VBAScriptNotifyName() As String

   ''' <summary>
   ''' Unique ID for this notify. This value should be set and read back
   ''' </summary>
   Property VBAScriptNotifyUniqueID() As Integer

   ''' <summary>
   ''' Read/Write, required
   ''' - Priority of the received notification message . Message is send according to the priority. Higer Priority has shorter wait time.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority

  ''' <summary>
  ''' Notify the receiver that a VBAScript has been deleted
  ''' </summary>
  ''' <param name="nType"></param>
  ''' <param name="sProgID"></param>
  ''' <remarks></remarks>
  Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
  ''' <summary>
  ''' Notify the reciever that a VBAScript has been added/changed and that it needs to update
  ''' </summary>
  ''' <param name="anType"></param>
  ''' <param name="asProgID"></param>
  ''' <remarks></remarks>
  Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
   ''' <summary>
   ''' This takes no arguments, unlike VBAScriptChanged.
   ''' </summary>
   Sub VBAScriptChangedFinalCall()

   ''' <summary>
   ''' Notify reciever that an VBA updates.
   ''' </summary>
   ''' <param name="nType">Enumberoff which VBA have ben changed.</param>
   ''' <remarks></remarks>
   Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)

End Interface
