' Holds one address-book row: a display name and an address that are cleaned of surrounding quotes
' when assigned, four more text columns that are returned trimmed, and a name/value collection
' created on first use. Column2 is the same value as Name, so either setter runs the same
' cleaning. When EmailAddressesAsBlankNamesWanted is nonzero, reading Name blanks a name that only
' repeats the address.
#Region "Imports"
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Collections.Specialized
Imports System.Linq
#End Region

Friend Class CAddressEntry

#Region "Private"
    Private m_name As String
    Private m_address As String
    Private m_addressType As String
    Private m_column3 As String
    Private m_column4 As String
    Private m_column5 As String
    Private m_column6 As String
    Private m_columns As NameValueCollection
    ''' <summary>
    ''' Used as a flag: any nonzero value counts as true in the Name getter.
    ''' </summary>
    Private m_emailAddressesAsBlankNamesWanted As Integer
#End Region

#Region "Public interface"

    Public Property EmailAddressesAsBlankNamesWanted As Integer
        Get
            Return m_emailAddressesAsBlankNamesWanted
        End Get
        Set(value As Integer)
            m_emailAddressesAsBlankNamesWanted = value
        End Set
    End Property

    Public Property Name() As String
        Get
            ' The blanking writes back to m_name, so after one read with the flag set, a name
            ' equal to the address stays empty even if the flag is later cleared.
            If m_emailAddressesAsBlankNamesWanted Then
                If m_name = m_address Then
                    m_name = ""
                End If
            End If

            Return (Trim(m_name))
        End Get
        Set(ByVal value As String)
            ' In the transmission process, address entry column 2 may hold a little more than just the display name,
            ' e.g. the name may be followed by bracketed tags and an address and need to be cleaned of all this extra stuff
            ' to get the display only name, also required of recipient.name references

            Dim posit As Integer

            ' At most one double quote and then one single quote are removed from each end, in
            ' that order; e.g. "'Ann'" becomes Ann, but ''Ann'' becomes 'Ann'.
            m_name = Trim(value)
            If Left(m_name, 1) = Chr(34) Then
                m_name = Mid(m_name, 2, (Len(m_name) - 1))
            End If
            If Right(m_name, 1) = Chr(34) Then
                m_name = Mid(m_name, 1, Len(m_name) - 1)
            End If
            If Left(m_name, 1) = "'" Then
                m_name = Mid(m_name, 2, (Len(m_name) - 1))
            End If
            If Right(m_name, 1) = "'" Then
                m_name = Mid(m_name, 1, Len(m_name) - 1)
            End If

            'this should do it to clean the name in a variety of different ways
            'remove from the <space>( until the @ sign at the end.
            'This should get the name ready for processing.

            posit = InStr(1, m_name, " (", CompareMethod.Binary)
            If posit > 0 Then
                Dim posit2 As Integer = InStr(posit, m_name, "@", CompareMethod.Binary)
                If posit2 > 0 Then
                    m_name = Left(m_name, posit - 1)
                End If
            End If

        End Set
    End Property

    Public Property Address() As String
        Get
            Return (Trim(m_address))
        End Get
        Set(ByVal value As String)

            ' Same quote stripping as Name but without the bracket truncation, so an address keeps
            ' any bracketed text.
            m_address = Trim(value)
            If Left(m_address, 1) = Chr(34) Then
                m_address = Mid(m_address, 2, (Len(m_address) - 1))
            End If
            If Right(m_address, 1) = Chr(34) Then
                m_address = Mid(m_address, 1, Len(m_address) - 1)
            End If
            If Left(m_address, 1) = "'" Then
                m_address = Mid(m_address, 2, (Len(m_address) - 1))
            End If
            If Right(m_address, 1) = "'" Then
                m_address = Mid(m_address, 1, Len(m_address) - 1)
            End If
        End Set

    End Property

    Public Property Column2() As String
        Get
            ' Alias for Name, so the display-name cleaning and the blank-name rule apply to column
            ' 2 as well.
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property Column3() As String
        Get
            Return (Trim(m_column3))
        End Get
        Set(ByVal value As String)
            ' Stored as given; only the getter trims, unlike Name and Address, which are cleaned
            ' on assignment.
            m_column3 = value
        End Set
    End Property

    Public Property Column4() As String
        Get
            Return (Trim(m_column4))
        End Get
        Set(ByVal value As String)
            m_column4 = value
        End Set
    End Property

    Public Property Column5() As String
        Get
            Return (Trim(m_column5))
        End Get
        Set(ByVal value As String)
            m_column5 = value
        End Set
    End Property

    Public Property Column6() As String
        Get
            Return (Trim(m_column6))
        End Get
        Set(ByVal value As String)
            m_column6 = value
        End Set
    End Property


    Public Function Columns() As NameValueCollection
        ' Created on the first call, and the same instance is returned afterwards, so callers can
        ' fill it in place.
        If m_columns Is Nothing Then
            m_columns = New NameValueCollection
        End If
        Return m_columns
    End Function

#End Region

End Class
