using System;
using System.Linq;
using Snow;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]
namespace Template.Tests
{
    public class Explore
    {
        [Fact]
        public void Layout()
        {
            using (Tried t = new Tried())
            {
                t.Run("MB_SBZhuD_Fun", "0,0", "400,0", "400,400", "0,400", "end", "end");
                t.Run("MB_SBLiangD_Fun", "end", "400,50", "4400,50", "4400,350", "400,350", "end", "end");
                t.Run("MB_SBBanD_Fun", "0,0", "4400,0", "4400,3000", "0,3000", "end", "end");
                foreach (var e in t.Draw.ToList()) Console.WriteLine(e.GetType().Name);
                t.Run("MB_SBCalc_Fun", "box -100,-100 5000,3100", "end");
                foreach (var e in t.All<MBBase>()) Console.WriteLine(e.GetType().Name + " MJ=" + e.MianJi + " TJ=" + e.TiJi + " DM=" + e.DiMian);
            }
        }
    }
}
