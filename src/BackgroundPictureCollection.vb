''' <summary>
''' Keeps an ordered list of background pictures and two dirty flags telling the view whether the
''' manager tree or the graphics must be refreshed. AddPicture, Delete and MergeFrom set both flags;
''' ManagerTreeNodes clears the manager flag and RenderGraphics clears the graphics flag, so callers
''' check DoesItNeedToRefreshManager and DoesItNeedToRenderGraphics before rebuilding. ReadLimlFile
''' adds a picture for each image element through AddPicture, and WriteLimlFile saves them in list
''' order.
''' </summary>
Friend Class BackgroundPictureCollection

    ''' <summary>
    ''' List order is both the drawing order and the save order.
    ''' </summary>
    Private Items As System.Collections.Generic.List(Of BackgroundPicture)
    Private ViewChanges As ViewNotificationType

    Public Sub New()
        Items = New System.Collections.Generic.List(Of BackgroundPicture)
    End Sub

    ''' <summary>
    ''' The flags are copied too, so the copy reports the same pending refreshes.
    ''' </summary>
    Public Function DeepCopy() As BackgroundPictureCollection
        Dim newBackgroundPictureCollection As New BackgroundPictureCollection
        For Each loopBackgroundPicture As BackgroundPicture In Me.Items
            newBackgroundPictureCollection.Items.Add(loopBackgroundPicture.DeepCopy)
        Next
        ' ViewChanges copy
        newBackgroundPictureCollection.ViewChanges = Me.ViewChanges

        Return newBackgroundPictureCollection
    End Function

    ''' <summary>
    ''' Each incoming picture is copied so the two collections share no instances; the flags are set
    ''' even when the incoming collection is empty.
    ''' </summary>
    Public Sub MergeFrom(ByVal incomingBackgroundPictures As BackgroundPictureCollection)
        For Each loopBackgroundPicture As BackgroundPicture In incomingBackgroundPictures.Items
            Me.Items.Add(loopBackgroundPicture.DeepCopy)
        Next
        ViewChanges.Graphics = True
        ViewChanges.Manager = True
    End Sub

    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager
    End Function

    Public Function ManagerTreeNodes() As System.Collections.Generic.List(Of TreeNode)
        ' one node for each Background Picture
        Dim output As New System.Collections.Generic.List(Of TreeNode)
        For Each loopBackgroundPicture As BackgroundPicture In Items
            output.Add(loopBackgroundPicture.ManagerTreeNode(Me))
        Next

        ' DoesItNeedToRefreshManager returns False from here until the next change.
        ViewChanges.Manager = False

        Return output
    End Function

    Public Sub AddPicture(ByVal fileName As String, ByVal referencePath As String)
        ViewChanges.Manager = True
        ViewChanges.Graphics = True
        Me.Items.Add(New BackgroundPicture(fileName, referencePath))
    End Sub

    Public Sub RenderGraphics(ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect)
        ' iterate through components.  The components know if redraw is necessary
        For Each loopBackgroundPicture As BackgroundPicture In Items
            loopBackgroundPicture.RenderGraphics(xnaDevice, effect)
        Next loopBackgroundPicture

        ViewChanges.Graphics = False
    End Sub

    Public Function DoesItNeedToRenderGraphics() As Boolean
        Return ViewChanges.Graphics
    End Function

    ''' <summary>
    ''' Removes the first item that is this same instance; if it is absent nothing is removed, but
    ''' both flags are still set.
    ''' </summary>
    Public Sub Delete(ByVal picture As BackgroundPicture)
        ViewChanges.Manager = True
        ViewChanges.Graphics = True
        Me.Items.Remove(picture)
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal referencePath As String)

        ' create background pictures
        For Each loopBackgroundPicture As BackgroundPicture In Items
            loopBackgroundPicture.WriteLimlFile(Writer, referencePath)
        Next

    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal referencePath As String)
        ' Expects Current on the parent of the image elements; with no image child the position is
        ' left unchanged.
        If xpiter.Current.MoveToChild("image", "") Then
            Do
                Dim fileName As String = xpiter.Current.GetAttribute("filename", "")
                AddPicture(fileName, referencePath)
            Loop Until xpiter.Current.MoveToNext("image", "") = False

            ' back up to the parent
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' A value type, so assigning ViewChanges copies both flags.
    ''' </summary>
    Private Structure ViewNotificationType
        Dim Manager As Boolean
        ' determines that the component needs to something
        Dim Graphics As Boolean
    End Structure

End Class
