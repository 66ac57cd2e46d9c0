Namespace talrora.ui.sul.layout
    ''' <summary>
    ''' The position and size that a template gives a component, Integer.MinValue where unset, and
    ''' the effective bounds that layout gives its control. An unset x or y stays unset.
    ''' </summary>
    Public Class SPositionAttr
        Public x As Integer = Integer.MinValue
        Public y As Integer = Integer.MinValue
        Public width As Integer = Integer.MinValue
        Public height As Integer = Integer.MinValue

        Public effectiveX, effectiveY, effectiveWidth, effectiveHeight As Integer

        Private mControl As Control = Nothing

        Public ReadOnly Property control As Control
            Get
                Return Me.mControl
            End Get
        End Property

        ''' <summary>
        ''' Binds this position to the control, which takes the values that are set.
        ''' </summary>
        Public Sub initializeView(ByVal control As Control)
            Me.mControl = control
            If TypeOf control Is Form Then
                Me.setEffectiveBounds(CType(control, Form).ClientSize)
            Else
                Me.setEffectiveBounds(control.Size)
            End If
        End Sub

        ''' <summary>
        ''' Keeps the set values, takes need where width or height is unset, and gives the control
        ''' these bounds (a form: its client size).
        ''' </summary>
        Friend Sub setEffectiveBounds(ByVal need As Size)
            Me.effectiveX = Me.x
            Me.effectiveY = Me.y
            Me.effectiveWidth = If(Me.width = Integer.MinValue, need.Width, Me.width)
            Me.effectiveHeight = If(Me.height = Integer.MinValue, need.Height, Me.height)

            If Me.x <> Integer.MinValue Then
                Me.mControl.Left = Me.x
            End If
            If Me.y <> Integer.MinValue Then
                Me.mControl.Top = Me.y
            End If
            If TypeOf Me.mControl Is Form Then
                If Me.x <> Integer.MinValue OrElse Me.y <> Integer.MinValue Then
                    CType(Me.mControl, Form).StartPosition = FormStartPosition.Manual
                End If
                CType(Me.mControl, Form).ClientSize = New Size(Me.effectiveWidth, Me.effectiveHeight)
            Else
                Me.mControl.Size = New Size(Me.effectiveWidth, Me.effectiveHeight)
            End If
        End Sub
    End Class

    Public Class SLayoutMgr
        ''' <summary>
        ''' Gives the component's control its effective bounds: an unset width or height comes from
        ''' the control's preferred size or, for a container, from its children's extent.
        ''' </summary>
        Public Shared Sub computeEffectiveBounds(ByVal comp As SComponent)
            Dim c As Control = comp.position.control
            Dim need As Size = Size.Empty
            If TypeOf comp Is SLayoutContainer Then
                For Each child As Control In c.Controls
                    need = New Size(Math.Max(need.Width, child.Right), Math.Max(need.Height, child.Bottom))
                Next
            Else
                need = c.GetPreferredSize(Size.Empty)
            End If
            comp.position.setEffectiveBounds(need)
        End Sub
    End Class
End Namespace
