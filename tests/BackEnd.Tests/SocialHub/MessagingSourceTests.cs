using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using BackEnd.Tests.Servers;
using SHDumper;
using SHEmail;
using SHHuaweiSms;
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
    }
}
