// Stand-in of the obfuscator's hidden-string machinery that 003_DataTables calls. Nothing is
// decoded: a string accessor returns its id (or member name) as text, a hidden flag is true, and
// the start-up calls of the obfuscator's runtime do nothing.
namespace nqpOtXOo470rCyblmb
{
    public static class qAu11ncqB4T8O9KPkm
    {
        public static string Y1F3i8yoos(int id) { return id.ToString(); }
        public static bool Ha53oSVSqV(int id) { return true; }
    }
}

namespace EpkahdCADRClmWgnBj
{
    public static class GkVowXBPnTbBoKFRY0 { public static void WV3fgx4ze5QjN() { } }
}

namespace sq7VOL7ehuVG45IX8w
{
    public static class H2Lqfk3fCQ95a2vEtd { public static void kLjw4iIsCLsZtxc4lksN0j() { } }
}

namespace DataTables.EpkahdCADRClmWgnBj
{
    public static class GkVowXBPnTbBoKFRY0 { public static void WV3fgx4ze5QjN() { } }
}

namespace DataTables.sq7VOL7ehuVG45IX8w
{
    public static class H2Lqfk3fCQ95a2vEtd { public static void kLjw4iIsCLsZtxc4lksN0j() { } }
}

namespace DataTables
{
    public static class Strings
    {
        public static string Get(int id) { return id.ToString(); }
    }

    public static class StringTable
    {
        public static string Get(int id) { return id.ToString(); }
        public static bool Check(int id) { return true; }
    }

    public static class Protection
    {
        public static string GetString(int id) { return id.ToString(); }
        public static bool Check(int id) { return true; }
    }

    public static class Key
    {
        public static string String_82010 => "82010";
        public static string String_82018 => "82018";
        public static string String_82036 => "82036";
        public static string String_82054 => "82054";
        public static string String_82066 => "82066";
        public static string String_82078 => "82078";
        public static string String_82092 => "82092";
        public static string String_82106 => "82106";
        public static string String_82126 => "82126";
        public static string String_82146 => "82146";
        public static string String_82160 => "82160";
        public static string String_82174 => "82174";
        public static string String_82198 => "82198";
        public static string String_82222 => "82222";
        public static string String_82244 => "82244";
    }

    public static class PubConstant
    {
        public static string DL => nameof(DL);
        public static string draw => nameof(draw);
        public static string gingshurushuzi => nameof(gingshurushuzi);
        public static string meterYYN => nameof(meterYYN);
        public static string pic => nameof(pic);
        public static string tishi => nameof(tishi);
        public static string weight => nameof(weight);
        public static string xiaohao => nameof(xiaohao);
        public static string xiaohao1 => nameof(xiaohao1);
        public static string yiliao => nameof(yiliao);
        public static string yiliao1 => nameof(yiliao1);
        public static string yongliang => nameof(yongliang);
    }

    public static class ff
    {
        public static class fffe0ce4653e4d3fb590b6d7cc317239
        {
            public static string fff016698b0871c8095d9b2e21276da2b3 => nameof(fff016698b0871c8095d9b2e21276da2b3);
            public static string fff1c08186ff4fcf59c82bf75e784ba096 => nameof(fff1c08186ff4fcf59c82bf75e784ba096);
            public static string fff23045934f848e783de895d33770c2a => nameof(fff23045934f848e783de895d33770c2a);
            public static string fff2778a7b0835c406cbcc108e9b7f672 => nameof(fff2778a7b0835c406cbcc108e9b7f672);
            public static string fff37f51951ed6d5c69973ce8050a53ad9 => nameof(fff37f51951ed6d5c69973ce8050a53ad9);
            public static string fff3895aa82fd6aaec5f11044fe0f53ef9 => nameof(fff3895aa82fd6aaec5f11044fe0f53ef9);
            public static string fff38a4ba248944678b352b63950fef968 => nameof(fff38a4ba248944678b352b63950fef968);
            public static string fff41e61959d9934f8e8233f40a1a89688f => nameof(fff41e61959d9934f8e8233f40a1a89688f);
            public static string fff4ae1a13c130b864052fbaa75dfdf4b9 => nameof(fff4ae1a13c130b864052fbaa75dfdf4b9);
            public static string fff4e0635b004a79a9007c0b4fb71f7a => nameof(fff4e0635b004a79a9007c0b4fb71f7a);
            public static string fff668b98301542312d81e718da65ea875 => nameof(fff668b98301542312d81e718da65ea875);
            public static string fff731acf42c4af90154336ac90e96e8f => nameof(fff731acf42c4af90154336ac90e96e8f);
            public static string fff8158e19484492ea0dfb9167b95ae458 => nameof(fff8158e19484492ea0dfb9167b95ae458);
            public static string fffa644c2a47049d4147871489f244344a => nameof(fffa644c2a47049d4147871489f244344a);
            public static string fffae427f32f73ad9529e6341ff0843ba3 => nameof(fffae427f32f73ad9529e6341ff0843ba3);
            public static string fffaf8b484c2e4941e2caab444f890bbaa => nameof(fffaf8b484c2e4941e2caab444f890bbaa);
            public static string fffb6e99c4a6ae8d3e627b24892a596ce7 => nameof(fffb6e99c4a6ae8d3e627b24892a596ce7);
            public static string fffc59a6d2f67d9137898aac067b2a5ee8 => nameof(fffc59a6d2f67d9137898aac067b2a5ee8);
            public static string fffcdee0acd09b76ccc48ebca8c8b0a76b => nameof(fffcdee0acd09b76ccc48ebca8c8b0a76b);
            public static string fffef6db04f746a04c229e9835c74c720 => nameof(fffef6db04f746a04c229e9835c74c720);
        }
    }
}

namespace DataTables
{
    public partial class E_Table
    {
        // The obfuscator's per-object start-up call in the constructor.
        static void X8hJMVjlruswFuLFAcb(E_Table table) { }
    }
}

public partial class model
{
    // The obfuscator's per-object start-up call in the constructor.
    static void NvqBQgVQNQmWwp7A7V2(model m) { }
}

namespace DataTables
{
    public partial class MingXiBiao
    {
        // A hidden string kept in the code as scrambled text and a key: the key comes back as text.
        string QhOCAPTCiEmjqyKxsqU(string text, int key) { return key.ToString(); }
    }
}
