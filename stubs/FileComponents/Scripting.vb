' Stands in for the Windows scripting runtime's FileSystemObject (Scripting): the drives of this
' machine, taken from .NET's DriveInfo. DriveInfo knows no share names, so ShareName is Nothing
' for every drive and no drive maps a path to a UNC share here.
Imports System.IO

Namespace Scripting
    Public Enum DriveTypeConst
        UnknownType = 0
        Fixed = 2
    End Enum

    Public Class FileSystemObject
        Public ReadOnly Property Drives As List(Of Drive)
            Get
                Return DriveInfo.GetDrives().Select(Function(d) New Drive(d)).ToList()
            End Get
        End Property
    End Class

    Public Class FileSystemObjectClass
        Inherits FileSystemObject
    End Class

    Public Class Drive
        Private ReadOnly Info As DriveInfo

        Friend Sub New(info As DriveInfo)
            Me.Info = info
        End Sub

        ''' <summary>"D:" on Windows, the mount point elsewhere ("" for "/"): no trailing separator.</summary>
        Public ReadOnly Property Path As String
            Get
                Return Info.Name.TrimEnd("\"c, "/"c)
            End Get
        End Property

        Public ReadOnly Property ShareName As String
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property DriveType As DriveTypeConst
            Get
                Return If(Info.DriveType = IO.DriveType.Fixed, DriveTypeConst.Fixed, DriveTypeConst.UnknownType)
            End Get
        End Property

        Public ReadOnly Property FreeSpace As Object
            Get
                Return Info.AvailableFreeSpace
            End Get
        End Property
    End Class
End Namespace
