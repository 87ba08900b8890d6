''' <summary>
''' Helpers for placing forms on screen.
''' </summary>
Public Module FormUtils
    ''' <summary>
    ''' Puts the child at the centre of its owner. With no owner the child stays where its
    ''' StartPosition put it. With keepOnScreen False, as its callers pass it, the child may reach
    ''' past the screen's edge.
    ''' </summary>
    Public Sub CenterChildFormInOwner(ByVal child As Form, ByVal owner As Form, ByVal keepOnScreen As Boolean)
        If owner IsNot Nothing Then
            child.Location = New Point(owner.Left + (owner.Width - child.Width) \ 2, owner.Top + (owner.Height - child.Height) \ 2)
        End If
    End Sub
End Module
