' Renders the subtree under a TreeView's first root into a bitmap in three recursive pre-order
' passes. The first pass gives each node a row and a depth-based X, measures widths and stores a
' DefListRec in the node's Tag. The second copies each parent's coordinates into its children's
' records, and the third draws icons, labels and connectors. The passes share q, y and mGr, and
' must run in that order.
Option Compare Text
Option Explicit On 

Public Class DefPrintTreeView

	Dim q As DefListRec
	Dim mPrintLineHeight As Single
	Dim mYHalf As Single
	Dim mIndent As Single
	Dim mXHalf As Single
	Dim mFont As Font = New Font("Microsoft Sans Serif", 9, FontStyle.Regular)
	Dim mPen As Pen = New Pen(Color.Black, 0.75)
	Dim mMaximumX As Single = 0
	Dim mGr As Graphics
	Dim mTestBMP As Bitmap = New Bitmap(10, 10)

	Dim y As Single
	Dim x As Single
	Dim bmpScreenshot As System.Drawing.Bitmap

	Sub New()

		mGr = Graphics.FromImage(mTestBMP)
		mGr.Clear(Color.White)

		q.Text = ""
		q.X = 0
		q.Y = 0
		q.ParentX = 0
		q.ParentY = 0
		q.BoldFont = False

	End Sub

	Function DrawTree(ByVal n As TreeView) As Bitmap
		Dim c As Bitmap
		mMaximumX = 0
		mPrintLineHeight = gIcons.ImageSize.Height + 2
		mYHalf = mPrintLineHeight / 2
		mIndent = gIcons.ImageSize.Width
		mXHalf = mIndent / 2
		y = 0
		q.BoldFont = False
		q.Level = 0
		q.ImageIndex = -1
		mTreeRecAdd(n.Nodes(0))
		mTreeRecParent(n.Nodes(0))
		' Widths were measured from X, but labels start one icon width further right, so one
		' indent is added.
		mMaximumX += mIndent
		c = New Bitmap(CInt(mMaximumX), CInt(y))
		mGr.Dispose()
		mGr = Graphics.FromImage(c)
		mGr.Clear(Color.White)
		mTreeLoad(n.Nodes(0), c)
		' Measuring goes back to the small bitmap, so the caller may dispose the picture.
		mGr.Dispose()
		mGr = Graphics.FromImage(mTestBMP)
		DrawTree = c
	End Function

	Private Sub mTreeRecAdd(ByVal n As TreeNode)
		Dim wN As TreeNode
		Dim w As Single
		q.Text = n.Text
		q.ImageIndex = n.ImageIndex
		q.Y = y
		y += mPrintLineHeight
		' A full path holding two separators gives level 2, so X = 2 * mIndent.
		q.Level = UBound(Split(n.FullPath, gSep))
		q.X = q.Level * mIndent
		w = mGr.MeasureString(n.Text, mFont).Width + q.X
		If w > mMaximumX Then mMaximumX = w
		n.Tag = q
		For Each wN In n.Nodes
			mTreeRecAdd(wN)
		Next
	End Sub

	Private Sub mTreeRecParent(ByVal n As TreeNode)
		Dim wN As TreeNode
		q = n.Tag
		If IsNothing(n.Parent) Then
			' The -1 marks the root so that no connector is drawn for it.
			q.ParentY = -1
			q.ParentX = -1
		Else
			q.ParentY = CType(n.Parent.Tag, DefListRec).Y
			q.ParentX = CType(n.Parent.Tag, DefListRec).X
		End If
		n.Tag = q
		For Each wN In n.Nodes
			mTreeRecParent(wN)
		Next
	End Sub

	Private Sub mTreeLoad(ByVal n As TreeNode, ByVal B As Bitmap)
		Dim wN As TreeNode
		q = n.Tag
		mGr.DrawImage(gIcons.Images(n.ImageIndex), q.X, q.Y)

		mGr.DrawString(n.Text, mFont, Brushes.Black, q.X + gIcons.ImageSize.Width, q.Y)

		If q.ParentY > -1 Then
			mGr.DrawLine(mPen, q.X, q.Y + mYHalf, q.X - mXHalf, q.Y + mYHalf)
			' For a child one level deeper, q.X - mXHalf equals ParentX + mXHalf, so this line
			' runs straight up to the bottom of the parent's row.
			mGr.DrawLine(mPen, q.X - mXHalf, q.Y + mYHalf, q.ParentX + mXHalf, q.ParentY + mPrintLineHeight)
		End If

		For Each wN In n.Nodes
			mTreeLoad(wN, B)
		Next

	End Sub


End Class
