using System;
using System.IO;
using System.Linq;
using System.Threading;
using TelneRel.Logger;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    [Collection("LoggerFactory")]
    public class LoggerTests
    {
        [Fact]
        public void AddLogWritesIntoTheMonthFileAndCreateStructsReadsItBack()
        {
            string root = Path.Combine(Path.GetTempPath(), "logger-" + Guid.NewGuid().ToString("N"));
            AbstractLogger logger = LoggerFactory.Instance;
            logger.RootFolder = root;
            logger.FileRootName = "app_%y%m";
            logger.EnumToLog = (int)ENUM_LogType.WARNING;

            logger.AddLog(ENUM_LogType.WARNING, "disk - almost full", "Tester");
            logger.AddLog(ENUM_LogType.DEBUG, "not wanted", "Tester");
            DateTime now = DateTime.Now;
            string file = Path.Combine(root, now.ToString("yyyy"), now.ToString("MM"), "app_" + now.ToString("yyyyMM") + ".log");
            for (int i = 0; i < 100 && logger.GetQueueCount() > 0; i++) Thread.Sleep(50);
            for (int i = 0; i < 100 && !File.Exists(file); i++) Thread.Sleep(50);

            Assert.True(File.Exists(file));
            STRUCT_Log entry = Assert.Single(logger.createStructs(now.Date));
            Assert.Equal(ENUM_LogType.WARNING, entry.LogType);
            Assert.Equal("Tester", entry.Application);
            Assert.Equal("disk - almost full", entry.Message);
            Assert.Equal(now.Date, entry.Datetime.Date);
            Directory.Delete(root, true);
        }
    }
}
