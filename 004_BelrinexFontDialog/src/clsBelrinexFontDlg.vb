' Wraps two modal font pickers. The caller sets the size limits and the current font and size
' through the properties, calls one of the Show methods, and then reads FontData and FontSize.
' Each Show method copies this object's state into the public fields of a new form and blocks in
' ShowDialog. It copies the results back only when the form's OK flag is set, so a cancelled
' dialog leaves the properties unchanged.
Option Strict On

Public Class clsBelrinexFontDlg

    Dim pintMinSize As Integer = 7
    Dim pintMaxSize As Integer = 72
    Dim pstrFont As String
    Dim pstrSize As String

    ''' <summary>
    ''' Blank or non-numeric text is ignored and the previous limit is kept. CInt rounds decimals,
    ''' so "10.4" sets 10. Nothing checks this against the maximum, and a minimum above it leaves
    ''' the form's size list empty.
    ''' </summary>
    Public WriteOnly Property SetMinFontSize() As String
        Set(ByVal Value As String)
            If Value.Trim = "" Then Exit Property
            If Not IsNumeric(Value) Then Exit Property
            pintMinSize = CInt(Value)
        End Set
    End Property
    Public WriteOnly Property SetMaxFontSize() As String
        Set(ByVal Value As String)
            If Value.Trim = "" Then Exit Property
            If Not IsNumeric(Value) Then Exit Property
            pintMaxSize = CInt(Value)
        End Set
    End Property
    Public Property FontData() As String
        Get
            Return pstrFont
        End Get
        Set(ByVal Value As String)
            pstrFont = Value
        End Set
    End Property
    Public Property FontSize() As String
        Get
            Return pstrSize
        End Get
        Set(ByVal Value As String)
            pstrSize = Value
        End Set
    End Property

    Public Function ShowFontDlg(ByVal ownForm As System.Windows.Forms.IWin32Window) As Boolean

        Dim cfrm As New frmBelrinexFontDlg
        Dim blOK As Boolean = False

        With cfrm
            .pintMaxSize = pintMaxSize
            .pintMinSize = pintMinSize
            .pstrFont = pstrFont
            .pstrSize = pstrSize
            .ShowDialog(ownForm)
            If .pblOKCancel Then
                pstrFont = .pstrFont
                pstrSize = .pstrSize
            End If
            blOK = .pblOKCancel
            .Dispose()
        End With
        cfrm = Nothing

        Return blOK

    End Function
    ''' <summary>
    ''' No size is passed, so the form preselects its own default. On OK, the size the form returns
    ''' still replaces FontSize.
    ''' </summary>
    Public Function ShowFontOnlyDlg(ByVal ownForm As System.Windows.Forms.IWin32Window) As Boolean

        Dim cfrm As New frmBelrinexFontOnlyDlg
        Dim blOK As Boolean = False

        With cfrm
            .pintMaxSize = pintMaxSize
            .pintMinSize = pintMinSize
            .pstrFont = pstrFont
            .ShowDialog(ownForm)
            If .pblOKCancel Then
                pstrFont = .pstrFont
                pstrSize = .pstrSize
            End If
            blOK = .pblOKCancel
            .Dispose()
        End With
        cfrm = Nothing

        Return blOK

    End Function
End Class
