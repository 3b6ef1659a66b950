''' <summary>
''' enuClient is 0 and enuServer is 1 by implicit numbering.
''' </summary>
Public Enum enuConnectionType
    enuClient       ' Made a connection request
    enuServer       ' Received a connection request.
End Enum
