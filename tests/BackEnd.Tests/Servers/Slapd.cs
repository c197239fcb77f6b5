using System;
using System.Diagnostics;
using System.IO;

namespace BackEnd.Tests.Servers
{
    /// <summary>
    /// Debian's slapd on 127.0.0.1 on a port of its own, playing a small directory under dc=example,dc=org:
    /// the groups Editors (ann, bob) and Speakers (dee), each user's password being its uid and "pass".
    /// </summary>
    public sealed class Slapd : IDisposable
    {
        private readonly LocalServer server = new LocalServer();
        public int Port { get { return server.Port; } }

        public Slapd()
        {
            Directory.CreateDirectory(Path.Combine(server.Folder, "data"));
            File.WriteAllText(Path.Combine(server.Folder, "slapd.conf"), string.Join("\n",
                "include /etc/ldap/schema/core.schema", "include /etc/ldap/schema/cosine.schema", "include /etc/ldap/schema/inetorgperson.schema",
                "modulepath /usr/lib/ldap", "moduleload back_mdb", "pidfile " + server.Folder + "/slapd.pid",
                "database mdb", "suffix dc=example,dc=org", "directory " + server.Folder + "/data",
                "access to attrs=userPassword by anonymous auth by * none", "access to * by * read", ""));
            string ldif = "dn: dc=example,dc=org\nobjectClass: dcObject\nobjectClass: organization\no: Example\ndc: example\n\n";
            foreach (string[] user in new[] { new[] { "ann", "Ann Lee" }, new[] { "bob", "Bob Ray" }, new[] { "dee", "Dee Fox" } })
                ldif += "dn: uid=" + user[0] + ",dc=example,dc=org\nobjectClass: inetOrgPerson\nuid: " + user[0] + "\ncn: " + user[1] + "\nsn: "
                    + user[1].Split(' ')[1] + "\nuserPassword: " + user[0] + "pass\n\n";
            ldif += "dn: cn=Editors,dc=example,dc=org\nobjectClass: groupOfNames\ncn: Editors\nmember: uid=ann,dc=example,dc=org\nmember: uid=bob,dc=example,dc=org\n\n"
                + "dn: cn=Speakers,dc=example,dc=org\nobjectClass: groupOfNames\ncn: Speakers\nmember: uid=dee,dc=example,dc=org\n";
            File.WriteAllText(Path.Combine(server.Folder, "data.ldif"), ldif);
            using (Process add = Process.Start(new ProcessStartInfo("/usr/sbin/slapadd", "-f " + server.Folder + "/slapd.conf -l " + server.Folder + "/data.ldif")
                { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true }))
            {
                add.StandardError.ReadToEnd();
                add.WaitForExit();
            }
            server.Start("/usr/sbin/slapd", "-d 0 -f {folder}/slapd.conf -h ldap://127.0.0.1:{port}/");
        }

        public void Dispose() { server.Dispose(); }
    }
}
