using System;
using System.IO;
using DJProLibrary;
using Xunit;

namespace BackEnd.Tests.DJProLibrary
{
    public class PublicConfigurationTests
    {
        [Fact]
        public void CommandLineOfAnOnAirFileLoadsTheRadioConfiguration()
        {
            string root = Path.Combine(Path.GetTempPath(), "radio" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(root, "CONFIG"));
            Directory.CreateDirectory(Path.Combine(root, "DBPRO"));
            File.WriteAllText(Path.Combine(root, "CONFIG", "Jingle.ini"),
                "; radio settings\r\n[DEFAULT-PATH]\r\nCANFONTI=/music/\r\n[PERCORSI]\r\nDBF = /data/dbf/\r\n");
            File.WriteAllText(Path.Combine(root, "CONFIG", "OnAir.ini"), "[DATABASE]\r\nPATH=/data/onair\r\n");
            File.WriteAllText(Path.Combine(root, "CONFIG", "Studio2.ini"), "[DATABASE]\r\nPATH=/data/studio2\r\n");
            File.WriteAllText(Path.Combine(root, "CONFIG", "Split.ini"), "[DATABASE]\r\nPATH=/data/split\r\n[VIEW]\r\nSTARTMODE=1\r\n");

            PublicConfiguration config = new PublicConfiguration();
            config.SeparateCommmandLine(root + "\\CONFIG\\OnAir.ini");

            Assert.Equal(FoldersType.NewDJProStructure, config.RadioPathType);
            Assert.Equal("/music/", config.DefaultAudioPath);
            Assert.Equal("/data/dbf/", config.DataBaseFolder);
            Assert.Equal("/data/onair", config.IniOnair.GetValue("DATABASE", "PATH"));
            // Split.ini has a start mode, so it is no on-air file.
            Assert.Equal(2, config.IniOnairs.Count);
            Directory.Delete(root, true);
        }
    }
}
