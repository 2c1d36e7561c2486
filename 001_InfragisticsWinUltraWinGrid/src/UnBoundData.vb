	''' <summary>
	''' UnBoundData
	''' </summary>
Friend Class UnBoundData

		Friend Sub New()
			Clear()
		End Sub

        Protected Sub OnDispose()
            Clear()
        End Sub

		Friend Sub Clear()
			currentValue = Nothing
            originalValue = Nothing
		End Sub

		Private currentValue As Object
		''' <summary>
		''' Setting Current pushes the previous current value into Original. For example, setting 1
		''' and then 2 leaves Current=2 and Original=1.
		''' </summary>
		Friend Property Current() As Object
			Get
				Return currentValue
			End Get
			Set(ByVal Value As Object)
                originalValue = currentValue
                currentValue = Value
			End Set
		End Property

		Private originalValue As Object
        Friend Property Original() As Object
            Get
                Return originalValue
            End Get
            Set(ByVal Value As Object)
                If originalValue Is Nothing Then
                    originalValue = New Object(0) {}
                    originalValue = Value
                Else
                    originalValue = Value
                End If
            End Set
        End Property
 
		''' <summary>
		''' Current must be set first, because its setter overwrites Original. The passed original
		''' is applied afterwards so that it wins.
		''' </summary>
		Friend Sub Reset(ByVal Value As Object, ByVal Original As Object)
			Current = Value
            Me.Original = Original
		End Sub

		Friend Sub RestoreOriginal()
            ' Original is read into a local before Current changes it. For example, Current=2 and
            ' Original=1 become Current=1 and Original=2.
            Dim temp As Object = Original
            Current = temp
		End Sub

		Friend Sub SaveOriginal()
            ' A Nothing current value leaves Original untouched.
            If Not currentValue Is Nothing Then
                Original = currentValue
            End If
		End Sub
    End Class
