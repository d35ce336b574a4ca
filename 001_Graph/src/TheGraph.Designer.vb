<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TheGraph

    Private components As System.ComponentModel.IContainer

    ' Required for VS2005
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        Try
            If disposing AndAlso Not (components Is Nothing) Then
                components.Dispose()
            End If

            If Not (_TimeLineTextColor Is Nothing) Then
                _TimeLineTextColor.Dispose()
            End If
            _TimeLineTextColor = Nothing

            If Not (_TextColor Is Nothing) Then
                _TextColor.Dispose()
            End If
            _TextColor = Nothing

            If Not (YPen Is Nothing) Then
                YPen.Dispose()
            End If
            YPen = Nothing

            If Not (GLPen Is Nothing) Then
                GLPen.Dispose()
            End If
            GLPen = Nothing

            If Not (pen Is Nothing) Then
                pen.Dispose()
            End If
            pen = Nothing

            If Not (_font Is Nothing) Then
                _font.Dispose()
            End If
            _font = Nothing

            If Not (gx Is Nothing) Then
                gx.Dispose()
            End If
            gx = Nothing

        Finally
            MyBase.Dispose(disposing)
        End Try

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
