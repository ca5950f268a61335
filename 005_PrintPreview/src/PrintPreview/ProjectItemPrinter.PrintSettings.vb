' Copies the page setup held by CodeExtractor.Provider (printer name, paper kind, four margins and
' orientation) onto a print document, logging each value before applying it. Each setting has its
' own Try block, so a failure falls back to a fixed value and the later settings are still
' applied. The private helpers work on the tree obtained from _state.Counters: BuildTreeNodes
' resets its first node and then walks all descendants through ClearNodeTags, and AddAnchor stores
' a new C1Anchor on both a render object and the matching node's tag. Option Compare Text makes
' every string = comparison here, including the margin unit tests, ignore case.
Option Compare Text

Imports System.Drawing.Printing
Imports S1PrintPreviewControl
Imports C1.C1Preview
Imports VSNETcodePrint2010.Connect

Namespace PrintPreview
Partial Friend NotInheritable Class ProjectItemPrinter
    Implements System.IDisposable

#Region "Methodes"
    ''' <summary>
    ''' Valorise les options d'impression du document
    ''' </summary>
    ''' <param name="c1printdoc">document</param>
    ''' <remarks></remarks>
    Friend Sub ApplyPrintSettings(ByVal c1printdoc As S1PrintDocument)
        Dim strUnite As String = Nothing
        Dim c1doc As C1.C1Preview.C1PrintDocument = Nothing
        Dim mt As C1.C1Preview.Unit
        ' This text is passed to CodeExtractor.ShowError if an unexpected exception reaches the
        ' outer handler.
        Dim routineName As String = ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0)

        Try
            CodeExtractor.Logger.WriteLine(TokenParser.DecodeCachedString(2, 667825047, Nothing), OutlinePrinter.DecodeString(3, Nothing, 2027931693), ResourceLookup.GetText(Nothing, Nothing, 1348464053, 1))
            ' c1doc refers to the same document as c1printdoc, and every setter below casts it
            ' back to S1PrintDocument, so clearing c1doc at the end leaves the caller's reference
            ' untouched.
            c1doc = c1printdoc

            'imprimante
            CodeExtractor.Logger.WriteLine(ResourceLookup.GetText(Nothing, Nothing, 1348463661, 5) & PageBuilder.NormalizeText(CodeExtractor.Provider.PrinterSettings.PrinterName, 695, 691))
            ' If the printer name from the page setup cannot be applied, the fixed name from the
            ' Catch block is used so that the document still has a printer.
            Try
                ConfigReader.SetPrinter(CType(c1doc, S1PrintDocument), PageBuilder.NormalizeText(CodeExtractor.Provider.PrinterSettings.PrinterName, 221, 217), ChrW(706), ChrW(646))
            Catch oExPrinter As Exception
                ConfigReader.SetPrinter(CType(c1doc, S1PrintDocument), TokenParser.DecodeCachedString(3, 667824334, Nothing), ChrW(428), ChrW(488))
            End Try

            'format du papier
            CodeExtractor.Logger.WriteLine(OutlinePrinter.DecodeString(7, Nothing, 2027931709) & PadText(CInt(CodeExtractor.Provider.PageSetup.PaperKind), ChrW(166), 162))
            ' A paper kind that cannot be set falls back to A3 instead of aborting the remaining
            ' settings.
            Try
                PrintOptionsForm.SetPaperKind(CType(c1doc, S1PrintDocument), CodeExtractor.Provider.PageSetup.PaperKind, ChrW(483), 401)
            Catch oExPaper As Exception
                PrintOptionsForm.SetPaperKind(CType(c1doc, S1PrintDocument), PaperKind.A3, ChrW(510), 396)
            End Try

            ' The unit text is read once and drives all four margins: a value equal to the
            ' compared string gives inches, and anything else, including Nothing, gives
            ' centimetres. For example, a top margin of 2 with a non-matching unit becomes
            ' Unit(2.0, Cm).
            strUnite = CodeExtractor.Provider.PageSetup.Margins.Unit

            'marge
            CodeExtractor.Logger.WriteLine(TokenParser.DecodeCachedString(1, 667824321, Nothing) & CStr(CodeExtractor.Provider.PageSetup.Margins.Top) & strUnite)
            ' Any failure here, for example a conversion error in CDbl, leaves a top margin of
            ' 1440 twips, which is one inch.
            Try
                If strUnite = TokenParser.DecodeCachedString(0, 667824339, Nothing) Then
                    mt = New C1.C1Preview.Unit(CDbl(CodeExtractor.Provider.PageSetup.Margins.Top), C1.C1Preview.UnitTypeEnum.Inch)
                    Bootstrapper.ApplyMargin(CType(c1doc, S1PrintDocument), mt, ChrW(630), 633)
                Else
                    mt = New C1.C1Preview.Unit(CDbl(CodeExtractor.Provider.PageSetup.Margins.Top), C1.C1Preview.UnitTypeEnum.Cm)
                    Bootstrapper.ApplyMargin(CType(c1doc, S1PrintDocument), mt, ChrW(318), 305)
                End If
            Catch oExTop As Exception
                mt = New C1.C1Preview.Unit(1440.0, C1.C1Preview.UnitTypeEnum.Twips)
                Bootstrapper.ApplyMargin(CType(c1doc, S1PrintDocument), mt, ChrW(454), 457)
            End Try

            'marge basse
            CodeExtractor.Logger.WriteLine(TokenParser.DecodeCachedString(2, 667824302, Nothing) & CStr(CodeExtractor.Provider.PageSetup.Margins.Bottom) & strUnite)
            ' Same inch/centimetre choice for the bottom margin, applied through
            ' AboutDialog.SetMarginBottom and with the same one-inch fallback.
            Try
                If strUnite = TokenParser.DecodeCachedString(2, 667824337, Nothing) Then
                    mt = New C1.C1Preview.Unit(CDbl(CodeExtractor.Provider.PageSetup.Margins.Bottom), C1.C1Preview.UnitTypeEnum.Inch)
                    AboutDialog.SetMarginBottom(CType(c1doc, S1PrintDocument), mt, 495, 509)
                Else
                    mt = New C1.C1Preview.Unit(CDbl(CodeExtractor.Provider.PageSetup.Margins.Bottom), C1.C1Preview.UnitTypeEnum.Cm)
                    AboutDialog.SetMarginBottom(CType(c1doc, S1PrintDocument), mt, 236, 254)
                End If
            Catch oExBottom As Exception
                mt = New C1.C1Preview.Unit(1440.0, C1.C1Preview.UnitTypeEnum.Twips)
                AboutDialog.SetMarginBottom(CType(c1doc, S1PrintDocument), mt, 118, 100)
            End Try

            'marge gauche
            CodeExtractor.Logger.WriteLine(TokenParser.DecodeCachedString(8, 667824306, Nothing) & CStr(CodeExtractor.Provider.PageSetup.Margins.Left) & strUnite)
            ' The inch and centimetre branches go through Bootstrapper.ApplyMargin, while the
            ' fallback assigns MarginLeft directly with 1440 twips.
            Try
                If strUnite = TokenParser.DecodeCachedString(7, 667824340, Nothing) Then
                    mt = New C1.C1Preview.Unit(CDbl(CodeExtractor.Provider.PageSetup.Margins.Left), C1.C1Preview.UnitTypeEnum.Inch)
                    Bootstrapper.ApplyMargin(CType(c1doc, S1PrintDocument), mt, ChrW(267), 283)
                Else
                    mt = New C1.C1Preview.Unit(CDbl(CodeExtractor.Provider.PageSetup.Margins.Left), C1.C1Preview.UnitTypeEnum.Cm)
                    Bootstrapper.ApplyMargin(CType(c1doc, S1PrintDocument), mt, ChrW(261), 277)
                End If
            Catch oExLeft As Exception
                mt = New C1.C1Preview.Unit(1440.0, C1.C1Preview.UnitTypeEnum.Twips)
                CType(c1doc, S1PrintDocument).MarginLeft = mt
            End Try

            'marge droite
            CodeExtractor.Logger.WriteLine(TokenParser.DecodeCachedString(0, 667824266, Nothing) & CStr(CodeExtractor.Provider.PageSetup.Margins.Right) & strUnite)
            ' For the right margin, all three branches assign MarginRight directly on the
            ' document.
            Try
                If strUnite = TokenParser.DecodeCachedString(4, 667824343, Nothing) Then
                    mt = New C1.C1Preview.Unit(CDbl(CodeExtractor.Provider.PageSetup.Margins.Right), C1.C1Preview.UnitTypeEnum.Inch)
                    CType(c1doc, S1PrintDocument).MarginRight = mt
                Else
                    mt = New C1.C1Preview.Unit(CDbl(CodeExtractor.Provider.PageSetup.Margins.Right), C1.C1Preview.UnitTypeEnum.Cm)
                    CType(c1doc, S1PrintDocument).MarginRight = mt
                End If
            Catch oExRight As Exception
                mt = New C1.C1Preview.Unit(1440.0, C1.C1Preview.UnitTypeEnum.Twips)
                CType(c1doc, S1PrintDocument).MarginRight = mt
            End Try

            'orientation
            CodeExtractor.Logger.WriteLine(TokenParser.DecodeCachedString(8, 667824275, Nothing) & CStr(CInt(CodeExtractor.Provider.PageSetup.Orientation)))
            ' Landscape is True only when the orientation equals
            ' CodeExtractor.ResourceMarker.Landscape; every other value gives portrait.
            CType(c1doc, S1PrintDocument).Landscape = (CodeExtractor.Provider.PageSetup.Orientation = CodeExtractor.ResourceMarker.Landscape)
            ' InitializeSettings runs only after printer, paper, margins and orientation have all
            ' been applied to the document.
            InitializeSettings()

            ' Reserved is the inverse of CodeExtractor.HasWarnings at this point: True when no
            ' warnings are pending.
            c1printdoc.Reserved = Not CodeExtractor.HasWarnings
            CodeExtractor.Logger.WriteLine(ResourceLookup.GetText(Nothing, Nothing, 1348463647, 3))

            c1doc = Nothing
        Catch oEx As ArithmeticException
        Catch oExGeneral As Exception
            ' An ArithmeticException is caught by the earlier handler and discarded with no
            ' message; every other exception is reported through ShowError with routineName.
            CodeExtractor.ShowError(oExGeneral, routineName)
        End Try
    End Sub

#Region "Private"
    ''' <summary>
    ''' Réinitialise le tag d'un noeud d'arbre et de tous ses enfants
    ''' </summary>
    ''' <param name="NoeudEnCours">noeud actuel</param>
    ''' <remarks></remarks>
    Private Sub ClearNodeTags(ByVal NoeudEnCours As System.Windows.Forms.TreeNode)
        Dim LeTag As CodeExtractor.NodeTag
        Dim objEnfant As System.Windows.Forms.TreeNode
        Dim routineName As String = ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6)

        Try
            CodeExtractor.Logger.WriteLine(TokenParser.DecodeCachedString(0, 667825045, Nothing), StringDecryptor.LookupString(1, GetType(CodeExtractor.StringTable), 272576854), ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8))

            'initialise la variable tag pour cette classe
            LeTag = CType(TextHelpers.GetNodeTag(NoeudEnCours, 104, 5), CodeExtractor.NodeTag)
            ' The anchor reference and the self-added flag are cleared, and the modified tag is
            ' then written back to the node through SetNodeTag.
            LeTag.m_c1Object = Nothing
            LeTag.m_selfAdded = False

            'on ajoute le tag au noeud
            PagePreviewRenderer.SetNodeTag(NoeudEnCours, LeTag, 392, 503)

            'en recursif on réinitialise le tag de tous les enfants
            For Each objEnfant In OutlineWriter2.GetChildNodes(NoeudEnCours, 464, 422)
                ' Depth-first recursion stops at nodes without children. Each call has its own
                ' Try, so an error on one node is reported and its siblings are still processed.
                ClearNodeTags(objEnfant)
            Next
        Catch oExGeneral As Exception
            CodeExtractor.ShowError(oExGeneral, routineName)
        End Try
    End Sub


    ''' <summary>
    ''' Réinitialise les tags de l'arbre à partir du premier noeud
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BuildTreeNodes()
        Dim LeTag As CodeExtractor.NodeTag

        ' Without a tree source there is nothing to reset.
        If _state.Counters Is Nothing Then Exit Sub

        ' Element 0 of the node collection taken from _state.Counters is treated as the tree's
        ' first node.
        Dim node As System.Windows.Forms.TreeNode = _
        CType(CodeRenderer.GetTreeNode(OptionDictionary.GetTreeNodes(_state.Counters, 810, 845), 0, 2, 43), System.Windows.Forms.TreeNode)
        LeTag = CType(TextHelpers.GetNodeTag(node, 494, 387), CodeExtractor.NodeTag)
        LeTag.m_c1Object = Nothing
        ' The tag is stored on the node before ClearNodeTags clears it again, also resetting
        ' m_selfAdded, and then recurses through every descendant.
        node.Tag = LeTag

        ClearNodeTags(node)

    End Sub

    ''' <summary>
    ''' Ajoute les entete et pied de page
    ''' </summary>
    ''' <param name="oSource">classe d'impression encours de traitement</param>
    ''' <param name="strEnTeteParam">entete</param>
    ''' <param name="strPiedDePageParam">pied de page</param>
    ''' <param name="intHauteurParam">hauteur en valeur logique</param>
    ''' <param name="boolHeaderExistParam">header exist</param>
    ''' <param name="boolFooterExistParam">footer exist</param>
    ''' <remarks></remarks>
    Private Sub ApplyHeaderFooter(ByVal oSource As S1PrintPreviewControl.S1RenderArea, _
            ByVal strEnTeteParam As String, _
            ByVal strPiedDePageParam As String, _
            ByVal intHauteurParam As Integer, _
            ByVal boolHeaderExistParam As Boolean, _
            ByVal boolFooterExistParam As Boolean)

        ' The header and footer always use the HEADER_FOOTER style resolved from the document that
        ' owns oSource, whatever style the area itself uses.
        oSource.SetPageHeaderFooter( _
                strEnTeteParam, strPiedDePageParam, _
                VSNETcodePrint2010.ColorEventArgs.ResolveStyle(PageBuilder.GetPrintDocument(oSource, 140, 161), S1PrintDocument.enSTYLES.HEADER_FOOTER, 533, ChrW(606)), _
                intHauteurParam, _
                boolHeaderExistParam, _
                boolFooterExistParam)

    End Sub

    ''' <summary>
    ''' Creation d'un nouveau style
    ''' </summary>
    ''' <param name="enTypeParam">type de style à appliquer</param>
    ''' <remarks></remarks>
    Private Sub ApplyStyle(ByVal enTypeParam As S1PrintDocument.enSTYLES)
        ' This replaces the shared _state.Style with the style resolved from
        ' _state.PreviewDocument for enTypeParam, so the previous style is no longer held there.
        _state.Style = CType(VSNETcodePrint2010.ColorEventArgs.ResolveStyle(_state.PreviewDocument, enTypeParam, 194, ChrW(137)), C1.C1Preview.Style)
    End Sub

    ''' <summary>
    ''' Ajoute une ancre au noeud d'arbre correspondant au libelle
    ''' </summary>
    ''' <param name="strLibelleObjectParam">nom de l'ancre</param>
    ''' <param name="oObjectSelectionne">objet qui recoit l'ancre</param>
    ''' <remarks></remarks>
    Private Sub AddAnchor(ByVal strLibelleObjectParam As String, _
        ByVal oObjectSelectionne As C1.C1Preview.RenderObject)

        Dim objTreeNode As System.Windows.Forms.TreeNode = Nothing
        Dim oAnchor As C1.C1Preview.C1Anchor
        Dim oTempTag As CodeExtractor.NodeTag

        ' Anchors are created only when CommandRouter is enabled and the project kind is not Web;
        ' otherwise the method does nothing.
        If CodeExtractor.Provider.CommandRouter.IsEnabled And Not (CodeExtractor.Provider.CommandRouter.Kind = CodeExtractor.ProjectKind.Web) Then
            ' retourne le noeud correspondant au libelle parametre
            objTreeNode = FindNode(CType(CodeRenderer.GetTreeNode(OptionDictionary.GetTreeNodes(_state.Counters, 735, 696), 0, 888, 849), System.Windows.Forms.TreeNode), strLibelleObjectParam)

            ' If no tree node matches the label, nothing is created and the render object is left
            ' without an anchor.
            If objTreeNode Is Nothing Then
                Exit Sub
            End If

            oTempTag = CType(TextHelpers.GetNodeTag(objTreeNode, 340, 313), CodeExtractor.NodeTag)
            oAnchor = New C1.C1Preview.C1Anchor(strLibelleObjectParam)

            ' Ajout
            MainForm2.GetAnchors(oObjectSelectionne, ChrW(509), 424).Add(oAnchor)

            oTempTag.m_c1Object = oAnchor
            ' The tag is assigned back to the node after m_c1Object is set, so the node carries
            ' the new anchor.
            objTreeNode.Tag = oTempTag
        End If
    End Sub

    Private Sub LoadTree(ByVal strCle As String, ByVal strValeur As String)
        Dim oReader As New ConfigReader()

        ' A fresh EventHub is installed only while the handlers run for this key and value, then
        ' removed, so no hub stays attached after the call.
        SetDocument(New EventHub())
        GetDocument().RaiseHandlers(strCle, strValeur)
        SetDocument(Nothing)
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Read-only accessors expose the Owner, Cache and Lines parts of the shared _state without
    ''' allowing callers to replace them.
    ''' </summary>
    Friend ReadOnly Property SettingsSource() As CodeRenderer
        Get
            Return _state.Owner
        End Get
    End Property

    Friend ReadOnly Property ConnectionSource() As PrintPreviewRenderer
        Get
            Return _state.Cache
        End Get
    End Property

    ''' <summary>
    ''' This returns the _fallbackWriter field, not a member of _state.
    ''' </summary>
    Friend ReadOnly Property TreeSettingsSource() As SourceCodeRenderer
        Get
            Return _fallbackWriter
        End Get
    End Property

    Friend ReadOnly Property NodeSource() As PreviewPresenter
        Get
            Return _state.Lines
        End Get
    End Property

    ''' <summary>
    ''' This returns the _displayStyle field as it is currently set.
    ''' </summary>
    Friend ReadOnly Property DisplayStyle() As StyleRegistry
        Get
            Return _displayStyle
        End Get
    End Property
End Class
End Namespace
