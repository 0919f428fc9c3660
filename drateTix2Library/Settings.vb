''' <summary>
''' The settings file: its Setting values in file order and its Icons. Changes stay in memory
''' until Save writes them back to the same file.
''' </summary>
Public Class Settings
    Private m_FilePath As String
    Private m_Names As New List(Of String)
    Private m_Values As New Dictionary(Of String, String)
    Private m_Icons As New List(Of MyIcon)

    Public ReadOnly Property Names() As List(Of String)
        Get
            Return m_Names
        End Get
    End Property
    Public ReadOnly Property Icons() As List(Of MyIcon)
        Get
            Return m_Icons
        End Get
    End Property

    Public Sub New(ByVal FilePath As String)
        m_FilePath = FilePath
        Dim root As XElement = XElement.Load(FilePath)
        For Each s As XElement In root.<Setting>
            m_Names.Add(s.@Name)
            m_Values(s.@Name) = s.Value
        Next
        For Each i As XElement In root.<Icons>.<Icon>
            m_Icons.Add(New MyIcon With {.Name = i.@Name, .Type = i.@Type, .Image = i.@Image, .Link = i.@Link, .LinkArgs = i.@LinkArgs, _
                .OpenAnimation = CBool(i.@OpenAnimation), .OpenAnimationColor = Color.FromArgb(CInt(i.@OpenAnimationColor))})
        Next
    End Sub

    ''' <summary>
    ''' Returns "" for a name that is not in the file.
    ''' </summary>
    Public Function GetSetting(ByVal Name As String) As String
        If m_Values.ContainsKey(Name) Then Return m_Values(Name)
        Return String.Empty
    End Function

    ''' <summary>
    ''' A new name goes at the end of the file order.
    ''' </summary>
    Public Sub SetSetting(ByVal Name As String, ByVal Value As String)
        If Not m_Values.ContainsKey(Name) Then m_Names.Add(Name)
        m_Values(Name) = Value
    End Sub

    Public Sub RemoveIcon(ByVal Index As Integer)
        m_Icons.RemoveAt(Index)
    End Sub

    ''' <summary>
    ''' The icon at FromIndex goes before the icon now at InsertAt, then its old place is removed:
    ''' with A,B,C,D, MoveIcon(3, 0) gives B,C,A,D and MoveIcon(1, 3) gives A,D,B,C.
    ''' </summary>
    Public Sub MoveIcon(ByVal InsertAt As Integer, ByVal FromIndex As Integer)
        m_Icons.Insert(InsertAt, m_Icons(FromIndex))
        If FromIndex < InsertAt Then m_Icons.RemoveAt(FromIndex) Else m_Icons.RemoveAt(FromIndex + 1)
    End Sub

    Public Sub Save()
        Dim root As XElement = _
            <Settings>
                <%= From n In m_Names Select <Setting Name=<%= n %>><%= m_Values(n) %></Setting> %>
                <Icons>
                    <%= From i In m_Icons Select <Icon Name=<%= i.Name %> Type=<%= i.Type %> Image=<%= i.Image %> Link=<%= i.Link %> LinkArgs=<%= i.LinkArgs %>
                                                     OpenAnimation=<%= i.OpenAnimation.ToString %> OpenAnimationColor=<%= i.OpenAnimationColor.ToArgb %>/> %>
                </Icons>
            </Settings>
        root.Save(m_FilePath)
    End Sub

End Class
