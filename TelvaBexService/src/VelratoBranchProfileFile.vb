Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.Serialization


''' <summary>
''' The whole on-disk envelope: versioning + the entries list.
''' </summary>
<DataContract>
Friend NotInheritable Class VelratoBranchProfileFile

    ''' <summary>
    ''' Initializers don't run on load, so missing members give Version 0 and Items Nothing.
    ''' </summary>
    <DataMember> Public Property Version As Integer = 1
    <DataMember> Public Property Items As New List(Of VelratoBranchProfileRecord)

End Class
