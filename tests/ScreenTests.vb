Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports Xunit

' The screen's scripts in headless Chromium (Debian's chromium and chromium-driver), against the site that start.sh starts.
Public Class ScreenTests

    <Fact>
    Public Sub SearchAddFilterLimitMarkAndWarningsWorkInTheBrowser()
        Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        ' These flags let Chromium run headless, without a display, sandbox or GPU, and without
        ' background traffic.
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-background-networking", "--disable-component-update", "--disable-sync")
        Using driver As New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver"), options)
            ' FindElement retries for up to 10 seconds before it fails.
            driver.Manage().Timeouts().ImplicitWait = TimeSpan.FromSeconds(10)
            Dim site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
            driver.Navigate().GoToUrl(site & "InvestigationPackage.aspx?VisitNo=V1&Pt_no=P1&DoCode=DOC1&VisitDate=15/12/2026")
            ' Signs in with whatever the hospital field already holds.
            driver.FindElement(By.Id("btnSignIn")).Click()
            ' A fixed pause after each postback or script run, because the implicit wait covers
            ' finding elements, not changes to elements already found.
            Dim settled = Sub() Threading.Thread.Sleep(1500)

            driver.FindElement(By.Id("txtSearch")).SendKeys("profile")
            driver.FindElement(By.Id("btnSearch")).Click()
            settled()
            Assert.True(driver.FindElement(By.Id("divResultSearch")).Displayed)
            Assert.True(driver.FindElement(By.Id("ImgInsuredFilterHide")).Displayed)
            Assert.DoesNotContain("MaxLimit", driver.FindElement(By.Id("MaxLimitDiv")).GetAttribute("class"))

            ' Clicking PK004's checkbox in the results adds its package and sets the limit mark,
            ' as in the form-post test.
            driver.FindElement(By.CssSelector("input[data-pdcode='PK004']")).Click()
            settled()
            Assert.Contains("Serum Creatinine", driver.FindElement(By.Id("grdItem")).Text)
            Assert.Contains("MaxLimit", driver.FindElement(By.Id("MaxLimitDiv")).GetAttribute("class"))

            Dim apprQty As IWebElement = driver.FindElement(By.XPath("//tr[contains(., 'Serum Creatinine')]//input[contains(@id, 'txtApprQty')]"))
            apprQty.Clear()
            ' Typing a7 leaves 7, so the page's script drops the letter.
            apprQty.SendKeys("a7")
            Assert.Equal("7", apprQty.GetAttribute("value"))

            ' Hiding the filter shows the other image and ticks the scheme-only box.
            driver.FindElement(By.Id("ImgInsuredFilterHide")).Click()
            settled()
            Assert.True(driver.FindElement(By.Id("ImgInsuredFilterShow")).Displayed)
            Assert.True(driver.FindElement(By.Id("chkSchemeOnly")).Selected)

            ' V5 is the DOC2 visit that has its diagnosis, so the save button is enabled; the
            ' warning arrives as a browser alert.
            driver.Navigate().GoToUrl(site & "InvestigationPackage.aspx?VisitNo=V5&Pt_no=P5&DoCode=DOC2&VisitDate=15/12/2026")
            driver.FindElement(By.Id("btSave")).Click()
            settled()
            Assert.Equal("Warning: No Packages Selected.", driver.SwitchTo().Alert().Text)
        End Using
    End Sub

End Class
