' Shows a window that describes one known issue and how to fix it, with all of its text read from
' an XML document embedded in the assembly. The constructor stores whether the issue is solved and
' the issue name, then shows the form, so the Load handler runs with both already set. Load parses
' the XML and finds the Rsnl element whose name attribute equals the issue name. It fills the
' labels from that element's Resolved or Unresolved branch and from the shared Reasons, Risks and
' Steps nodes. Each References node that is found becomes clickable links through addLinkLabels,
' and their click handler opens the stored link target.
Imports System.Xml
Imports System.IO

Public Class Resolutions
    Dim resolutionxml As XmlDocument
    ''' <summary>
    ''' Chooses between the Resolved and Unresolved branch of the entry. Only the constructor sets
    ''' it.
    ''' </summary>
    Dim isSolved As Boolean
    ''' <summary>
    ''' Matched against the name attribute of an Rsnl element in every lookup below.
    ''' </summary>
    Dim problem As String
    Private Sub Resolutions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            resolutionxml = New XmlDocument()

            ' If GetResourceTextFile fails, it returns Nothing. The parse here then throws, and
            ' the catch at the end of this handler logs the error.
            resolutionxml.LoadXml(GetResourceTextFile("IssueResolutions.xml"))

            If isSolved Then
                ' Problem, RecommendedSolution and Risks are required. If one is absent, InnerText
                ' throws, control jumps to the catch, and every label and link after that point
                ' stays unfilled.
                lblProbDesc.Text = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Resolved/Problem").InnerText

                lblRecSolnDesc.Text = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Resolved/RecommendedSolution").InnerText
            Else
                lblProbDesc.Text = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Unresolved/Problem").InnerText

                lblRecSolnDesc.Text = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Unresolved/RecommendedSolution").InnerText
            End If
            lblProblem.Width = lblProbDesc.Width
            Dim strbld As New System.Text.StringBuilder()
            Dim iterate As Integer = 1
            ' Reasons is optional, and its label pair is hidden when it is missing. Each child is
            ' numbered from 1. For example, children "A" and "B" become "1. A" and "2. B" on
            ' separate lines.
            If resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Reasons") IsNot Nothing Then
                lblReasons.Visible = True
                lblReasonsDesc.Visible = True
                For Each nd As XmlNode In resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Reasons").ChildNodes

                    strbld.AppendFormat("{0}. {1}", iterate, nd.InnerText)
                    strbld.AppendLine()
                    iterate += 1
                Next
                lblReasonsDesc.Text = strbld.ToString()
                ' Clears the builder so that the Steps text does not start with the reasons.
                strbld.Length = 0
            Else
                lblReasons.Visible = False
                lblReasonsDesc.Visible = False
            End If


            lblRisksDesc.Text = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Risks").InnerText
            If resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Steps") IsNot Nothing Then
                lblSteps.Visible = True
                lblStepsDesc.Visible = True
                ' Enumerating the Steps node walks its child nodes. Each step goes on its own line
                ' without a number.
                For Each nd As XmlNode In resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Steps")

                    strbld.Append(nd.InnerText)

                    strbld.AppendLine()

                Next
                lblStepsDesc.Text = strbld.ToString()
            Else
                lblSteps.Visible = False
                lblStepsDesc.Visible = False
            End If

            ' Links are added in a fixed order: the entry's general References, then its
            ' product-specific References_ node, then the same two nodes under the Resolved or
            ' Unresolved branch. All of them go under one shared heading.
            Dim rf As XmlNode = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/References")
            If rf IsNot Nothing Then
                addLinkLabels(rf)
            End If
            rf = Nothing

            ' The product-specific node name is References_ followed by Str_productName in upper
            ' case.
            rf = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/References_" & Str_productName.ToUpper)
            If rf IsNot Nothing Then
                addLinkLabels(rf)
            End If
            rf = Nothing

            If isSolved Then

                rf = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Resolved/References")
                If rf IsNot Nothing Then
                    addLinkLabels(rf)
                End If
                rf = Nothing

                rf = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Resolved/References_" & Str_productName.ToUpper)
                If rf IsNot Nothing Then
                    addLinkLabels(rf)
                End If

            Else

                rf = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Unresolved/References")
                If rf IsNot Nothing Then
                    addLinkLabels(rf)
                End If
                rf = Nothing

                rf = resolutionxml.SelectSingleNode("/Resolutions/Rsnl[@name='" & problem & "']/Unresolved/References_" & Str_productName.ToUpper)
                If rf IsNot Nothing Then
                    addLinkLabels(rf)
                End If

            End If


            ' AutoScroll is switched off while the horizontal bar is disabled and hidden, then
            ' switched back on. This keeps vertical auto-scrolling while horizontal scrolling
            ' stays off.
            FlowLayoutPanel1.HorizontalScroll.Maximum = 0
            FlowLayoutPanel1.AutoScroll = False
            FlowLayoutPanel1.HorizontalScroll.Enabled = False
            FlowLayoutPanel1.HorizontalScroll.Visible = False
            FlowLayoutPanel1.VerticalScroll.Visible = False
            FlowLayoutPanel1.AutoScroll = True

            ' A height of 0 in MaximumSize means no height limit. With AutoSize on, the label
            ' wraps at this width and grows downward. The problem text is pinned to the panel
            ' width, and the other texts wrap at 480 pixels.
            lblProbDesc.MaximumSize = New Size(FlowLayoutPanel1.Width, 0)
            lblProbDesc.MinimumSize = New Size(FlowLayoutPanel1.Width, 0)
            lblProbDesc.AutoSize = True
            lblReasonsDesc.MaximumSize = New Size(480, 0)
            lblReasonsDesc.AutoSize = True
            lblRecSolnDesc.MaximumSize = New Size(480, 0)
            lblRecSolnDesc.AutoSize = True
            lblRisksDesc.MaximumSize = New Size(480, 0)
            lblRisksDesc.AutoSize = True
            lblStepsDesc.MaximumSize = New Size(480, 0)
            lblStepsDesc.AutoSize = True

        Catch ex As Exception
            ' The form stays open and shows whatever was filled before the failure.
            ErrorLogger("Resolutions_Load", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Reads an embedded text resource whole. On any failure it logs the error and falls through,
    ''' so the caller gets Nothing instead of text.
    ''' </summary>
    Function GetResourceTextFile(ByVal filename As String) As String
        Try
            Dim result As String = ""
            ' With a Type argument, the resource name is looked up within that type's namespace,
            ' so the file name alone is enough.
            Using sr As Stream = Me.GetType().Assembly.GetManifestResourceStream(Me.GetType(), filename)
                Using sr2 As New StreamReader(sr)
                    result = sr2.ReadToEnd()
                End Using
            End Using
            Return result
        Catch ex As Exception
            ErrorLogger("Resolutions class, GetResourceTextFile method", ex.Message, "ADB.log")
        End Try
    End Function

    Sub New(ByVal status As Boolean, ByVal issueType As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        isSolved = status
        problem = issueType
        ' The field assignments must come before Show, because showing the form raises Load, which
        ' reads them.
        Me.Show()
    End Sub
    Private Sub linkLabelClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        Try
            ' Marks the label as visited so it turns purple. The stored LinkData, the entry's Link
            ' text, is passed to Process.Start.
            TryCast(sender, LinkLabel).LinkVisited = True
            System.Diagnostics.Process.Start(e.Link.LinkData.ToString())
        Catch ex As Exception
            ErrorLogger("Resolutions class, linkLabelClicked method:", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub addLinkLabels(ByVal nd As XmlNode)
        Try
            ' The heading is created only once, and it is found again by the control name lblRef.
            ' This lets several reference nodes share a single References heading.
            If FlowLayoutPanel1.Controls("lblRef") Is Nothing Then
                Dim lblref As New Label()
                With lblref
                    .Name = "lblRef"
                    .Text = "References"
                    .Font = New Font("Verdana", 9.75, FontStyle.Bold)
                    .Margin = New Padding(0, 5, 3, 0)
                    .AutoSize = True
                    .Size = New Size(179, 16)
                    .TextAlign = ContentAlignment.MiddleLeft
                End With

                FlowLayoutPanel1.Controls.Add(lblref)
            End If
            ' Each child must have Text and Link children. If one is missing, an exception is
            ' thrown and the remaining children are skipped.
            For Each n As XmlNode In nd.ChildNodes
                Dim linklbl As New LinkLabel()
                Dim dt As New LinkLabel.Link()
                With linklbl
                    .Text = n.SelectSingleNode("Text").InnerText
                    .AutoSize = True
                    .Font = New Font("Verdana", 9, FontStyle.Regular)
                    .Margin = New Padding(0, 0, 3, 5)
                    .Size = New Size(91, 14)
                    .VisitedLinkColor = Color.Purple
                    ' The link covers the whole label text and carries the target as LinkData for
                    ' linkLabelClicked.
                    dt.LinkData = n.SelectSingleNode("Link").InnerText
                    .Links.Add(dt)
                    AddHandler .LinkClicked, AddressOf linkLabelClicked

                End With
                FlowLayoutPanel1.Controls.Add(linklbl)
            Next
        Catch ex As Exception
            ErrorLogger("addLinkLabels", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
