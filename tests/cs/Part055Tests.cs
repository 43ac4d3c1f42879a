using System;
using galvolin.common.ramain;
using pdftron.PDF;
using pdftron.PDF.Tools.Utilities;
using Selvolio.Shared;
using Selvolio.Shared.View.Controller;
using Xunit;

namespace Tests.Cs
{
    /// <summary>
    /// 055's viewer controls are WPF and do not run under Mono; these tests cover the part's code that does:
    /// the viewer's start-up and the dates that AnnotationPopup shows.
    /// </summary>
    public class Part055Tests
    {
        [Fact]
        public void ViewerStartUp_ReadsSoftwareRenderingFromTheRuntime()
        {
            ModuleInitializer.Initialize();
            Assert.Equal(RARuntime.Instance.get_RADat(283).Contains("#60986#"), PdfViewerCreationOptions.Instance.UseSoftwareRendering);
            Assert.False(PdfViewerCreationOptions.Instance.IsCachingEnabled);
        }

        [Fact]
        public void NoteDate_IsTheUtcDateInLocalTimeLessTheOffsetHours()
        {
            var utc = new DateTime(2026, 3, 5, 10, 0, 0, DateTimeKind.Utc);
            var date = Utils.GetUtcDate(utc);
            Assert.Equal(utc.ToLocalTime(), Utils.GetLocalDate(date));

            date.UT_hour = 2;
            Assert.Equal(utc.ToLocalTime().AddHours(-2), Utils.GetLocalDate(date));
        }

        [Fact]
        public void NoteDate_WithoutADateIsTheDefaultDate()
        {
            Assert.Equal(default(DateTime).ToLocalTime(), Utils.GetLocalDate(null));
        }
    }
}
