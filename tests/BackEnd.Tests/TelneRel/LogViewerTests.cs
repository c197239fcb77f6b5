using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using TelneRel.Forms.Controls;
using TelneRel.Logger;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    [Collection("LoggerFactory")]
    public class LogViewerTests
    {
        [Fact]
        public void TheFiltersPickLinesByTypeAndText()
        {
            string root = Path.Combine(Path.GetTempPath(), "viewer" + Guid.NewGuid().ToString("N"));
            AbstractLogger logger = LoggerFactory.Instance;
            logger.RootFolder = root;
            logger.FileRootName = "viewer";
            logger.EnumToLog = 0x1FF - AbstractLogger.DefaultEnumType;
            logger.AddLog(ENUM_LogType.INFO, "Program started", "Tester");
            logger.AddLog(ENUM_LogType.WARNING, "Disk almost full", "Tester");
            logger.AddLog(ENUM_LogType.ERROR, "Device not found", "Tester");
            logger.AddLog(ENUM_LogType.ERROR, "Disk failure", "Tester");
            List<STRUCT_Log> logs = null;
            for (int i = 0; i < 100 && (logs == null || logs.Count < 4); i++)
            {
                Thread.Sleep(50);
                logs = logger.createStructs(DateTime.Today);
            }

            GroupFilters filters = new GroupFilters();
            List<STRUCT_Log> shown = null;
            filters.FilterItemClick += l => shown = l;
            filters.Initialize(logs);

            filters.TypeFilters = ENUM_LogType.ERROR;
            Assert.Equal(new[] { "Device not found", "Disk failure" }, shown.Select(l => l.Message).ToArray());

            filters.Controls.Find("txtSearch", true).OfType<ShadowTextBox>().Single().Text = "Disk";
            filters.TypeFilters = ENUM_LogType.ERROR | ENUM_LogType.WARNING;
            Assert.Equal(new[] { "Disk almost full", "Disk failure" }, shown.Select(l => l.Message).ToArray());
            Directory.Delete(root, true);
        }
    }
}
