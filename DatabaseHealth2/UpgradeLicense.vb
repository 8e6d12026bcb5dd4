''' <summary>
''' A modal dialog for upgrading a product license: it offers license tiers, instance counts and a
''' license period, prices the upgrade, and opens a checkout page in the browser. It must be shown
''' through the ShowDialog overload so the parent form (current level, instance limit, expiry) and
''' the connected-instance count are stored before Load reads them. Load fills both combo boxes and
''' checks the radio button for the current tier; each selection change calls RecalcPricing, which
''' updates the labels and caches the total in m_totalCost. PayNow_Click then reuses that cached
''' total and the current selections to build the checkout query string.
''' </summary>
Public Class UpgradeLicense
    Dim m_parent As MainForm
    Dim m_totalConnected As Integer

    ''' <summary>
    ''' Yearly price of one instance at each tier; the pricing labels, the credit line and the cost
    ''' math all read these.
    ''' </summary>
    Dim standardPrice As Decimal = 7.99D
    Dim enterprisePrice As Decimal = 19.99D

    ''' <summary>
    ''' Written only by RecalcPricing when a paid tier is checked, and read by PayNow_Click, so a
    ''' Trial selection leaves the last paid total in place.
    ''' </summary>
    Dim m_totalCost As Decimal = 0D
    Dim m_numLicenses As Integer = 0

    ''' <summary>
    ''' Stores the parent and the connected count before the base ShowDialog raises Load, which
    ''' dereferences m_parent.
    ''' </summary>
    Overloads Function ShowDialog(ByRef parent As MainForm, ByVal totalConnected As Integer) As DialogResult

        m_parent = parent
        m_totalConnected = totalConnected

        Return MyBase.ShowDialog()

    End Function


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Always adds exactly one item. A Trial gets one year from today. A paid license whose expiry
    ''' is more than two months away keeps its current end date; otherwise the item offers one year
    ''' from today. Setting SelectedIndex to 0 raises SelectedIndexChanged and so a pricing pass.
    ''' </summary>
    Private Sub fillInLicensedUntilComboBox()

        LicensedUntilComboBox.Items.Clear()

        Dim licensedUntil As String = m_parent.LicenseExpires

        If m_parent.LicenseLevel = "Trial" Then
            LicensedUntilComboBox.Items.Add("One year - good until " & DateAdd("yyyy", 1, Today))
        Else

            ' The expiry string is implicitly converted to a date here; it must parse in the
            ' current culture.
            If DateAdd("m", -2, licensedUntil) > Today Then
                LicensedUntilComboBox.Items.Add("Current license period - good until " & DateAdd("yyyy", 0, licensedUntil))
            Else
                LicensedUntilComboBox.Items.Add("Add one year - good until " & DateAdd("yyyy", 1, Today))
            End If
        End If

        LicensedUntilComboBox.SelectedIndex = 0

    End Sub

    Private Sub UpgradeLicense_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        fillInLicensedUntilComboBox()

        Dim currentInstanceLimitString As String = m_parent.InstanceLimit.ToString()

        ' The string is compared with a number through implicit conversion; that limit value is
        ' shown as "UNLIMITED".
        If currentInstanceLimitString = 99999999 Then
            currentInstanceLimitString = "UNLIMITED"
        End If

        InstanceCountComboBox.Items.Clear()

        ' Builds the fixed choices 1–5, 10–50 by tens, 75–250 by 25s, then UNLIMITED.
        ' FindStringExact below can only select one of these texts.
        For instances As Integer = 1 To 5
            InstanceCountComboBox.Items.Add(instances.ToString())
        Next

        For instances As Integer = 10 To 50 Step 10
            InstanceCountComboBox.Items.Add(instances.ToString())
        Next

        For instances As Integer = 75 To 250 Step 25
            InstanceCountComboBox.Items.Add(instances.ToString())
        Next

        InstanceCountComboBox.Items.Add("UNLIMITED")

        If currentInstanceLimitString <> "UNLIMITED" Then
            ' If the current limit is above the connected count, the current limit is preselected;
            ' a limit not in the list gives index -1, meaning no selection.
            If CInt(currentInstanceLimitString) > m_totalConnected Then
                InstanceCountComboBox.SelectedIndex = InstanceCountComboBox.FindStringExact(currentInstanceLimitString)
            Else
                ' Rounds the connected count up to a listed size. 7 gives 10. 63 gives 70 and then
                ' 75. An exact multiple still moves up, so 20 gives 30. Counts of 5 or less are
                ' looked up as they are.
                If m_totalConnected > 5 Then
                    m_totalConnected = m_totalConnected + (10 - (m_totalConnected Mod 10))
                End If

                If m_totalConnected > 50 Then
                    m_totalConnected = m_totalConnected + (25 - (m_totalConnected Mod 25))
                End If


                ' Results above 250 are not in the list, so FindStringExact returns -1 and nothing
                ' is selected.
                InstanceCountComboBox.SelectedIndex = InstanceCountComboBox.FindStringExact(m_totalConnected)
            End If
        Else
            InstanceCountComboBox.SelectedIndex = InstanceCountComboBox.FindStringExact("UNLIMITED")
        End If


        CurrentLicenseLabel.Text = "Current license: " + m_parent.LicenseLevel + " license for " + currentInstanceLimitString + " instances valid until " + m_parent.LicenseExpires + "."

        ' Setting Checked raises the matching CheckedChanged handler, which recalculates pricing.
        ' A level other than these three leaves every button unchecked.
        If m_parent.LicenseLevel = "Trial" Then
            FreeTrialRadioButton.Checked = True
            StandardLicenseRadioButton.Checked = False
            EnterpriseLicenseRadioButton.Checked = False
        End If

        If m_parent.LicenseLevel = "Standard" Then
            FreeTrialRadioButton.Checked = False
            StandardLicenseRadioButton.Checked = True
            EnterpriseLicenseRadioButton.Checked = False
        End If

        If m_parent.LicenseLevel = "Enterprise" Then
            FreeTrialRadioButton.Checked = False
            StandardLicenseRadioButton.Checked = False
            EnterpriseLicenseRadioButton.Checked = True
        End If

        StandardLicenseRadioButton.Text = "Standard License:  Just $" & standardPrice.ToString() + " per instance per year."
        ' The monthly figure is the yearly price divided by 12, shown with up to two decimals;
        ' 7.99 gives 0.67.
        StandardLicenseMonthly.Text = "That's just $" & (CDbl(standardPrice) / 12).ToString("0.##") + " per instance per month."

        EnterpriseLicenseRadioButton.Text = "Enterprise License: Just $" & enterprisePrice.ToString() + " per instance per year."
        EnterpriseLicenseMonthly.Text = "That's just $" & (CDbl(enterprisePrice) / 12).ToString("0.##") + " per instance per month."


    End Sub

    ''' <summary>
    ''' Trial hides the count, period and price groups; the recalculation then shows zeros because
    ''' the paid branch is skipped.
    ''' </summary>
    Private Sub FreeTrialRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FreeTrialRadioButton.CheckedChanged
        InstanceCountGroupBox.Visible = False
        TimePeriodGroupBox.Visible = False
        PriceGroupBox.Visible = False
        RecalcPricing()
    End Sub

    Private Sub StandardLicenseRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StandardLicenseRadioButton.CheckedChanged
        InstanceCountGroupBox.Visible = True
        TimePeriodGroupBox.Visible = True
        PriceGroupBox.Visible = True
        RecalcPricing()
    End Sub

    Private Sub EnterpriseLicesneRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnterpriseLicenseRadioButton.CheckedChanged
        InstanceCountGroupBox.Visible = True
        TimePeriodGroupBox.Visible = True
        PriceGroupBox.Visible = True
        RecalcPricing()
    End Sub

    ''' <summary>
    ''' Cost is the added instances times the yearly unit price times the period in years. With a
    ''' current Standard license for 10 instances and 20 selected at 7.99 over 182 remaining days:
    ''' 10 × 7.99 × 182/365 ≈ 39.84. UNLIMITED is priced as 256 instances.
    ''' </summary>
    Private Sub RecalcPricing()
        Dim totalCost As Decimal = 0
        Dim unitPrice As Decimal = 0
        Dim numLicenses As Integer = 0
        Dim numInsances As Decimal = 0

        Dim unitCost As Decimal = 0D
        Dim numberOfLicensesAlreadyPurchased As Integer = 0

        Dim currentLicenseLevel As String = ""

        If FreeTrialRadioButton.Checked = False Then
            unitCost = getSelectedPrice()


            If Not InstanceCountComboBox.SelectedItem Is Nothing Then
                Dim instanceString As String = InstanceCountComboBox.SelectedItem.ToString()

                If instanceString = "UNLIMITED" Then
                    numLicenses = 256
                Else
                    numLicenses = CInt(instanceString)
                End If
            End If

            currentLicenseLevel = m_parent.LicenseLevel

            ' A paid license is credited with its full current instance limit; a Trial gets no
            ' credit.
            If currentLicenseLevel <> "Trial" Then
                numberOfLicensesAlreadyPurchased = m_parent.InstanceLimit
            End If

            numInsances = getLicensePeriodInDecimalYears()


            totalCost = (numLicenses - numberOfLicensesAlreadyPurchased) * unitCost * numInsances

            unitPrice = getUnitPrice()

            m_totalCost = totalCost
            m_numLicenses = numLicenses
        End If

        ' unitPrice is the yearly price scaled by the period; unitCost is the plain yearly rate.
        InstanceCostLabel.Text = "$" + unitPrice.ToString("0.00") + "       ($" + unitCost.ToString("0.00") + " per year)"

        If numLicenses = 256 Then
            InstanceCountLabel.Text = "x " + "UNLIMITED" + " instances"
        Else
            InstanceCountLabel.Text = "x " + numLicenses.ToString() + " instances"
        End If

        Dim existingInstanceUnitPrice As Decimal

        ' currentLicenseLevel is set only on the paid branch, so the credit line appears only when
        ' a paid tier is checked and the current license is not a Trial.
        If numberOfLicensesAlreadyPurchased > 0 Then
            If currentLicenseLevel = "Standard" Then
                existingInstanceUnitPrice = standardPrice
            End If
            If currentLicenseLevel = "Enterprise" Then
                existingInstanceUnitPrice = enterprisePrice
            End If

            ExistingLabel.Text = "- " + numberOfLicensesAlreadyPurchased.ToString() + " " + currentLicenseLevel + " instances at $" + existingInstanceUnitPrice.ToString("0.00") + " credit"
        Else
            ExistingLabel.Text = ""
        End If


        TotalCostLabel.Text = "$" + totalCost.ToString("0.00") + " total"
    End Sub


    ''' <summary>
    ''' Returns 0 when neither paid tier is checked.
    ''' </summary>
    Private Function getSelectedPrice() As Decimal
        Dim price As Decimal = 0D

        If StandardLicenseRadioButton.Checked Then
            price = standardPrice
        End If

        If EnterpriseLicenseRadioButton.Checked Then
            price = enterprisePrice
        End If

        Return price
    End Function

    Private Function getUnitPrice() As Decimal
        Dim licensePeriod As Decimal = getLicensePeriodInDecimalYears()

        Dim unitPrice As Decimal = getSelectedPrice() * licensePeriod

        Return unitPrice
    End Function

    ''' <summary>
    ''' Derives the period from the text of the chosen item. "Current license period" gives the
    ''' remaining days over 365, so 73 days gives 0.2. Both one-year texts give 1. These markers
    ''' must stay in step with the texts added in fillInLicensedUntilComboBox. Any other text, or no
    ''' selection, gives 0.
    ''' </summary>
    Private Function getLicensePeriodInDecimalYears() As Decimal
        Dim licensePeriodAsDecimalYears As Decimal = 0D

        If Not LicensedUntilComboBox.SelectedItem Is Nothing Then

            Dim selectedItemString As String = LicensedUntilComboBox.SelectedItem.ToString()

            If selectedItemString.Length > 10 Then
                If selectedItemString.IndexOf("Current license period") > -1 Then
                    Dim licenseExpires As DateTime = DateTime.Parse(m_parent.LicenseExpires)
                    Dim today As DateTime = Now

                    ' DateDiff counts whole day boundaries, so an expiry later today gives 0 days.
                    Dim numerOfDays As Integer = CInt(DateDiff(DateInterval.Day, today, licenseExpires))

                    licensePeriodAsDecimalYears = CDec(numerOfDays / 365)
                ElseIf selectedItemString.IndexOf("One year - ") > -1 Then
                    licensePeriodAsDecimalYears = 1.0D
                ElseIf selectedItemString.IndexOf("Add one year - ") > -1 Then
                    licensePeriodAsDecimalYears = 1.0D
                End If

            End If
        End If

        Return licensePeriodAsDecimalYears
    End Function

    Private Sub InstanceCountComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstanceCountComboBox.SelectedIndexChanged
        RecalcPricing()
    End Sub

    Private Sub LicensedUntilComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LicensedUntilComboBox.SelectedIndexChanged
        RecalcPricing()
    End Sub

    ''' <summary>
    ''' Losing focus also recalculates, which covers edits that do not change the selected index.
    ''' </summary>
    Private Sub InstanceCountComboBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstanceCountComboBox.LostFocus
        RecalcPricing()
    End Sub

    Private Sub LicensedUntilComboBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LicensedUntilComboBox.LostFocus
        RecalcPricing()
    End Sub

    ''' <summary>
    ''' Produces the input length, the literal "234", then the sum of character codes. For "AB" this
    ''' gives "2234131". Convert.ToByte throws for a character above 255; the catch ends the loop,
    ''' so only the characters before it are summed.
    ''' </summary>
    Private Function getChecksumHash(ByVal input As String) As String

        Dim inputLength As Integer = input.Length
        Dim total As Integer = 0

        Try
            For i As Integer = 0 To input.Length - 1
                Dim nextLetter As Char = input.Substring(i, 1)
                total += Convert.ToByte(nextLetter)
            Next
        Catch ex As Exception
            ' ignore exception
        End Try

        Return inputLength.ToString() + "234" + total.ToString

    End Function


    ''' <summary>
    ''' Works only when a paid tier is checked and an instance count is selected; otherwise nothing
    ''' happens. The total comes from the last RecalcPricing pass, not a fresh calculation.
    ''' </summary>
    Private Sub PayNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PayNow.Click
        Dim existingLicenseExpires As String = m_parent.LicenseExpires

        Dim xmlFile As New MyXmlSettingsFile()

        ' The registration code is read from the "Registration" section of the settings file, with
        ' an empty default.
        Dim registrationCode As String = xmlFile.GetSectionValue("Registration", "RegistrationCode", "")

        Dim licenseTypeString As String = ""

        If StandardLicenseRadioButton.Checked Then
            licenseTypeString = "Standard License"
        End If

        If EnterpriseLicenseRadioButton.Checked Then
            licenseTypeString = "Enterprise License"
        End If

        Dim numYears As Decimal = getLicensePeriodInDecimalYears()

        If licenseTypeString.Length > 0 Then
            If Not InstanceCountComboBox.SelectedItem Is Nothing Then

                Dim instanceCountString As String = InstanceCountComboBox.SelectedItem.ToString()

                Dim numInstances As Integer = 0

                ' UNLIMITED is sent as a quantity of 1, so the unit price equals the whole total.
                If instanceCountString = "UNLIMITED" Then
                    numInstances = 1
                    licenseTypeString += " UNLIMITED"
                Else
                    numInstances = CInt(instanceCountString)
                    licenseTypeString += " per instance"
                End If
                Dim unitPriceDecimal As Decimal = m_totalCost / CDec(numInstances)
                Dim selectedItemString As String = LicensedUntilComboBox.SelectedItem.ToString()

                If selectedItemString.Length > 10 Then
                    If selectedItemString.IndexOf("Current license period") > -1 Then
                        ' The end date follows the chosen item. The current period keeps the
                        ' existing expiry. "One year" adds the period to today. Any other item
                        ' adds it to the existing expiry.
                        licenseTypeString += " valid thru " & DateAdd("yyyy", 0, existingLicenseExpires).ToString("MMMM dd, yyyy")
                    ElseIf selectedItemString.IndexOf("One year - ") > -1 Then
                        licenseTypeString += " valid thru " & DateAdd("yyyy", numYears, Today).ToString("MMMM dd, yyyy")
                    Else
                        licenseTypeString += " valid thru " & DateAdd("yyyy", numYears, existingLicenseExpires).ToString("MMMM dd, yyyy")
                    End If
                End If


                ' The check value covers the same total, quantity, code, type and unit price that
                ' are placed in the query string, in that order, so changing either side means
                ' changing both.
                Dim something As String = getChecksumHash(m_totalCost.ToString() + numInstances.ToString() + registrationCode + licenseTypeString + unitPriceDecimal.ToString("0.00"))

                ' The values are concatenated into the query string as they are and opened with
                ' the system's default handler for the link.
                System.Diagnostics.Process.Start("http://shop.example/Purchase_Checkout.php?&total=" + m_totalCost.ToString() + "&quantity=" + numInstances.ToString() + "&licenseCode=" + registrationCode + "&type=" + licenseTypeString + "&unitPrice=" + unitPriceDecimal.ToString("0.00") + "&something=" + something)
            End If
        End If

    End Sub

End Class
