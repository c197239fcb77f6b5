using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using BackEnd.Tests.Servers;
using SHDumper;
using SHEmail;
using SHHuaweiSms;
using SHSms;
using GsmComm.GsmCommunication;
using GsmComm.PduConverter;
using Xunit;

namespace BackEnd.Tests.SocialHub
{
    public class MessagingSourceTests
    {
        private static void RunFor(HubCross hub, double seconds)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            hub.RunUntil(() => DateTime.Now > end);
        }

        [Fact]
        public void NewMailBecomesMessagesOnceWithItsAttachmentsAndAWrongPasswordFails()
        {
            using (Dovecot imap = new Dovecot())
            {
                Assert.False(new Email { Host = "127.0.0.1", Port = imap.Port, SSL = false, Username = "tester", Password = "wrong" }.Login(false));
                Assert.True(new Email { Host = "127.0.0.1", Port = imap.Port, SSL = false, Username = "tester", Password = "secret" }.Login(false));

                imap.Deliver("From: Ann Lee <ann@example.org>\nTo: tester@example.org\nSubject: Request\n\nPlease play something blue.\n");
                byte[] png;
                using (Bitmap picture = new Bitmap(4, 3))
                using (MemoryStream data = new MemoryStream())
                {
                    picture.Save(data, ImageFormat.Png);
                    png = data.ToArray();
                }
                FileWriter target = new FileWriter { TargetDir = imap.Folder };
                Email source = new Email { Host = "127.0.0.1", Port = imap.Port, SSL = false, Username = "tester", Password = "secret", Interval = 1 };
                using (HubCross hub = new HubCross(source, target))
                {
                    hub.RunUntil(() => target.Sent.Count >= 1);
                    imap.Deliver("From: bob@example.org\nTo: tester@example.org\nSubject: Holiday\nMIME-Version: 1.0\nContent-Type: multipart/mixed; boundary=\"b1\"\n\n"
                        + "--b1\nContent-Type: text/plain\n\nThe beach.\n--b1\nContent-Type: image/png\nContent-Disposition: attachment; filename=\"beach.png\"\n"
                        + "Content-Transfer-Encoding: base64\n\n" + Convert.ToBase64String(png) + "\n--b1--\n");
                    hub.RunUntil(() => target.Sent.Count >= 3);
                    RunFor(hub, 2.5);
                }

                Assert.Equal(new[] { "Ann Lee", "bob@example.org", "bob@example.org" }, target.Sent.Select(m => m.Sender));
                Assert.Equal("Request" + Environment.NewLine + "Please play something blue.", target.Sent[0].Body.TrimEnd());
                Assert.Null(target.Sent[0].Attachment);
                // The attachment comes as a message of its own, with the subject; the hub downloads it from the source's message.
                Assert.Equal("Holiday", target.Sent[2].Body);
                Photo photo = Assert.IsType<Photo>(source.Incoming.Single(m => m.Attachment != null).Attachment);
                Assert.Equal("beach.png", photo.Source);
                photo.TargetDownload = Path.Combine(imap.Folder, "beach.png");
                Assert.True(photo.Download(null));
                Assert.Equal(png, File.ReadAllBytes(photo.TargetDownload));
            }
        }

        [Fact]
        public void TheModemsSmsBecomeMessagesOnceAreDeletedWhenAskedAndAWrongPasswordFails()
        {
            using (LocalServer modem = new LocalServer())
            {
                modem.Start("/usr/bin/python3", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HuaweiModem", "modem.py")
                    + " --port {port} --password secret --sms +393331234567 \"Hello from the beach\" --sms +393409876543 \"Play our song\"");
                string address = "127.0.0.1:" + modem.Port;
                Assert.False(new HuaweiSms { IpAddress = address, Password = "wrong" }.Login(false));
                Assert.True(new HuaweiSms { IpAddress = address, Password = "secret" }.Login(false));

                FileWriter kept = new FileWriter { TargetDir = modem.Folder };
                using (HubCross hub = new HubCross(new HuaweiSms { IpAddress = address, Password = "secret", Interval = 1 }, kept))
                {
                    hub.RunUntil(() => kept.Sent.Count >= 2);
                    RunFor(hub, 2.5);
                }
                Assert.Equal(new[] { "+393331234567", "+393409876543" }, kept.Sent.Select(m => m.Sender));
                Assert.Equal(new[] { "Hello from the beach", "Play our song" }, kept.Sent.Select(m => m.Body));

                FileWriter deleted = new FileWriter { TargetDir = modem.Folder };
                HuaweiSms deleting = new HuaweiSms { IpAddress = address, Password = "secret", Interval = 1, DeleteSms = true, HidePhoneNumber = true };
                using (HubCross hub = new HubCross(deleting, deleted))
                {
                    hub.RunUntil(() => deleted.Sent.Count >= 2);
                    // Forgetting them shows that the modem no longer has them.
                    deleting.Reset();
                    RunFor(hub, 2.5);
                }
                Assert.Equal(new[] { "**********567", "**********543" }, deleted.Sent.Select(m => m.Sender));
            }
        }

        private static DecodedMessage Decoded(string pdu, PhoneMessageStatus status = PhoneMessageStatus.ReceivedUnread)
        {
            return new DecodedMessage(new DecodedShortMessage(1, SmsPdu.Decode(pdu), status));
        }

        [Fact]
        public void SmsPdusDecodeIn7BitAndUcs2AndTheirPartsCarryTheConcatenationHeader()
        {
            // A delivered 7-bit message with the service centre's address.
            DecodedMessage seven = Decoded("07911326040000F0040B911346610089F60000208062917314080CC8F71D14969741F977FD07");
            Assert.Equal("+31641600986", seven.Sender);
            Assert.Equal("How are you?", seven.CompleteSms);
            Assert.Equal(new DateTime(2002, 8, 26, 19, 37, 41), seven.Datetime);
            Assert.False(seven.IsConcatenated());

            DecodedMessage ucs2 = Decoded("00040A81431711223200086221512151330020004300690074007400E00020006400690020006E006F0074007400650020263A");
            Assert.Equal("3471112223", ucs2.Sender);
            Assert.Equal("Città di notte ☺", ucs2.CompleteSms);

            DecodedMessage first = Decoded("00440C91933313325476000062215121513300A0050003010201A86F77FA8CA683C27450397D46D34174741934A787E9E9B71B046787F373101D5D06C9CBF17A794E9F83DE66101D5D06DDCBE5B50E342FBBC9A0FCBB2E07CDDFEE33E89EA6A34161D01CFD96D341E432393D0ED3D36F3728EC2683EE6590BC1C2683E8E832485C9ED3416F77790E7ABB41E1B4DC05A2A2C3EEF51C447F83CAF6B23CFF769741");
            DecodedMessage last = Decoded("00440C9193331332547600006221512151330019050003010202EEE837E82E7FD3CBA0B43B0412E6CB2E");
            Assert.True(first.IsConcatenated());
            Assert.Equal(1, first.SmsId);
            Assert.False(first.IsLastPartial);
            Assert.True(last.IsLastPartial);
            Assert.Equal("Tonight at eight the station plays the requests of the week: send your song with a short dedication and we read the best ones on air. Thanks to everyone who wrote in! Bye.",
                first.CompleteSms + last.CompleteSms);
            // In UCS-2 the six header octets are three characters.
            DecodedMessage ucsFirst = Decoded("00440C9193331332547600086221512151330012050003020201004300690074007400E00020");
            DecodedMessage ucsLast = Decoded("00440C9193331332547600086221512151330016050003020202006400690020006E006F007400740065");
            Assert.Equal("Città di notte", ucsFirst.CompleteSms + ucsLast.CompleteSms);

            // A message written to be sent names its destination; a status report, the message it reports on.
            DecodedMessage submit = Decoded("0011000B916407281553F80000AA0AE8329BFD4697D9EC37", PhoneMessageStatus.StoredUnsent);
            Assert.Equal("+46708251358", submit.Sender);
            Assert.Equal("hellohello", submit.CompleteSms);
            DecodedMessage report = Decoded("00062A0B916407281553F8622151215133006221512151430000");
            Assert.Equal("+46708251358", report.Sender);
            Assert.Equal("42", report.CompleteSms);
            Assert.Equal(new DateTime(2026, 12, 15, 12, 15, 34), report.Datetime);
        }

        [Fact]
        public void TheGsmModemsSmsAreJoinedCrossedOnceAndDeletedWhenAsked()
        {
            using (LocalServer pair = new LocalServer().Start("socat", "pty,raw,echo=0,link={folder}/ttyA pty,raw,echo=0,link={folder}/ttyB", false))
            {
                string port = Path.Combine(pair.Folder, "ttyA");
                for (int i = 0; i < 100 && !File.Exists(Path.Combine(pair.Folder, "ttyB")); i++) System.Threading.Thread.Sleep(100);
                string story = "Tonight at eight the station plays the requests of the week: send your song with a short dedication and we read the best ones on air. Thanks to everyone who wrote in! Bye.";
                using (LocalServer modem = new LocalServer().Start("/usr/bin/python3", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GsmModem", "modem.py")
                    + " --port " + pair.Folder + "/ttyB --operator \"Test Net\" --signal 24 --sms +393331234567 \"" + story + "\" --sms 3471112223 \"Città ☺\"", false))
                {
                    Sms sms = new Sms();
                    for (int i = 0; i < 100 && !sms.IsOpen(port, 9600, 1000); i++) System.Threading.Thread.Sleep(100);
                    Assert.Equal("Test Net", sms.GetOperator(port, 9600, 1000));
                    Assert.Equal(24, sms.CheckSignal(port, 9600, 1000));
                    Assert.False(sms.IsOpen(port + "X", 9600, 1000));

                    // Polling the whole storage raises each SMS once.
                    FileWriter polled = new FileWriter { TargetDir = modem.Folder };
                    using (HubCross hub = new HubCross(new Sms { PortName = port, MessageStatus = PhoneMessageStatus.All, PollingMode = true, HidePhoneNumber = true }, polled))
                    {
                        hub.RunUntil(() => polled.Sent.Count >= 2);
                        RunFor(hub, 2.5);
                    }
                    Assert.Equal(new[] { "**********567", "*******223" }, polled.Sent.Select(m => m.Sender));
                    Assert.Equal(new[] { story, "Città ☺" }, polled.Sent.Select(m => m.Body));

                    // Announced SMS are read as they come, and deleted.
                    FileWriter announced = new FileWriter { TargetDir = modem.Folder };
                    using (HubCross hub = new HubCross(new Sms { PortName = port, MessageStatus = PhoneMessageStatus.All, MessageDelete = true }, announced))
                    {
                        hub.RunUntil(() => announced.Sent.Count >= 2);
                        modem.Input.WriteLine("+441234567890 Late news");
                        modem.Input.Flush();
                        hub.RunUntil(() => announced.Sent.Count >= 3);
                        RunFor(hub, 1.5);
                    }
                    Assert.Equal(new[] { "+393331234567", "3471112223", "+441234567890" }, announced.Sent.Select(m => m.Sender));
                    Assert.Equal("Late news", announced.Sent[2].Body);
                    GsmCommMain left = new GsmCommMain(port, 9600, 1000);
                    left.Open();
                    Assert.Empty(left.ReadMessages(PhoneMessageStatus.All));
                    left.Close();
                }
            }
        }
    }
}
