''' <summary>
''' A 36-character help line code shown as six groups of six characters, each group named by a
''' letter (A to F) or a number (1 to 6).
''' </summary>
Friend Class UserControlHelplineCode
    Inherits System.Windows.Forms.UserControl

    Private Const c_groups As Integer = 6
    Private Const c_groupSize As Integer = 6
    ''' <summary>
    ''' Label i names box i, so both arrays run from 0 to c_groups - 1 and the setters below index
    ''' them together.
    ''' </summary>
    Private m_names(c_groups - 1) As Label
    Private m_boxes(c_groups - 1) As TextBox

    Friend Sub New()
        MyBase.New()
        ' Each group takes 95 pixels: a 20-pixel label at i * 95, then a 72-pixel box at i * 95 +
        ' 20, which leaves 3 pixels before the next group, so the width is 6 * 95 = 570.
        Me.Size = New System.Drawing.Size(c_groups * 95, 32)
        For i As Integer = 0 To c_groups - 1
            m_names(i) = New Label
            With m_names(i)
                .Font = New System.Drawing.Font("Verdana", 12.0!)
                .Location = New System.Drawing.Point(i * 95, 6)
                .Size = New System.Drawing.Size(20, 22)
            End With
            m_boxes(i) = New TextBox
            With m_boxes(i)
                .Font = New System.Drawing.Font("Consolas", 12.0!)
                .CharacterCasing = CharacterCasing.Upper
                .MaxLength = c_groupSize
                .Location = New System.Drawing.Point(i * 95 + 20, 2)
                .Size = New System.Drawing.Size(72, 28)
            End With
            Me.Controls.Add(m_names(i))
            Me.Controls.Add(m_boxes(i))
        Next
        ' Set only once every label exists, since the setter writes the text of every element of
        ' m_names.
        useLetterNames = True
    End Sub

    Friend WriteOnly Property useLetterNames() As Boolean
        Set(ByVal value As Boolean)
            For i As Integer = 0 To c_groups - 1
                If value Then
                    ' The character code of "A" plus i: group 2 is named "C".
                    m_names(i).Text = Chr(Asc("A") + i)
                Else
                    m_names(i).Text = CStr(i + 1)
                End If
            Next
        End Set
    End Property

    Friend WriteOnly Property canEdit() As Boolean
        Set(ByVal value As Boolean)
            For Each box As TextBox In m_boxes
                box.ReadOnly = Not value
            Next
        End Set
    End Property

    ''' <summary>
    ''' The whole code; Nothing empties every group.
    ''' </summary>
    Friend Property str() As String
        Get
            ' The groups are joined without padding, so a group typed short shifts every later
            ' character: "ABC" in A and "DEF" in B give "ABCDEF".
            Dim code As String = ""
            For Each box As TextBox In m_boxes
                code &= box.Text
            Next
            Return code
        End Get
        Set(ByVal value As String)
            For i As Integer = 0 To c_groups - 1
                ' Group i takes characters i * 6 + 1 to i * 6 + 6, so group 2 gets 13 to 18.
                ' Groups past the end of a shorter value are emptied, and characters after the
                ' 36th are dropped.
                m_boxes(i).Text = Mid(value & "", i * c_groupSize + 1, c_groupSize)
            Next
        End Set
    End Property

End Class
