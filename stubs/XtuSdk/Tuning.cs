// Stand-in for the Intel tuning SDK and its service XTU3SERVICE (outside code, not to be had here):
// the tuning controls the control centre's CPU_XTU reads and sets, each with its id, default,
// active and supported values. Tune keeps the value it is given, for the life of the process.
using System.Collections.Generic;
using System.Linq;

namespace Intel.Overclocking.SDK.Tuning
{
    public class TuningControl
    {
        public uint Id { get; internal set; }
        public decimal DefaultValue { get; internal set; }
        public decimal ActiveValue { get; internal set; }
        public List<decimal> SupportedValues { get; internal set; }
    }

    public class TuningLibrary
    {
        static readonly List<TuningControl> controls = new List<TuningControl>();

        static TuningLibrary()
        {
            // id, default, lowest, highest, step
            Add(2, 0, 0, 1.5m, 0.005m);        // core voltage override
            Add(34, 0, -250, 250, 1);          // core voltage offset
            Add(19, 29, 8, 42, 1);             // memory multiplier
            Add(73, 100, 100, 133, 33);        // memory reference clock
            Add(64, 0, 0, 3, 1);               // memory profile
            Add(7, 16, 10, 30, 1);             // tCL
            Add(8, 18, 10, 30, 1);             // tRCD/tRP
            Add(10, 36, 20, 60, 1);            // tRAS
            Add(40, 28, 16, 64, 1);            // tFAW
            Add(21, 312, 200, 600, 1);         // tRFC
            Add(22, 4, 2, 12, 1);              // tRRD
            Add(11, 12, 8, 24, 1);             // tWR
            Add(25, 6, 4, 12, 1);              // tRTP
            Add(23, 6, 4, 12, 1);              // tWTR
            foreach (uint ratio in new uint[] { 29, 30, 31, 32, 42, 43, 96, 97 })
                Add(ratio, 45, 8, 55, 1);      // turbo ratio limits, 1 to 8 cores
            Add(76, 41, 8, 50, 1);             // cache ratio
            Add(48, 45, 5, 200, 1);            // power limit 1 (W)
            Add(47, 90, 5, 250, 1);            // power limit 2 (W)
            Add(66, 28, 1, 128, 1);            // power limit time window (s)
            Add(102, 140, 0, 255, 1);          // VR current limit (A); 0 is automatic
        }

        static void Add(uint id, decimal defaultValue, decimal lowest, decimal highest, decimal step)
        {
            var supported = new List<decimal>();
            for (decimal v = lowest; v <= highest; v += step) supported.Add(v);
            controls.Add(new TuningControl { Id = id, DefaultValue = defaultValue, ActiveValue = defaultValue, SupportedValues = supported });
        }

        /// <summary>The controls as they stand now.</summary>
        public List<TuningControl> GetAvailableControls()
        {
            return controls.Select(c => new TuningControl { Id = c.Id, DefaultValue = c.DefaultValue, ActiveValue = c.ActiveValue, SupportedValues = c.SupportedValues }).ToList();
        }

        /// <summary>Sets control id to value; false when there is no such control.</summary>
        public bool Tune(uint id, decimal value, out bool rebootRequired)
        {
            rebootRequired = false;
            TuningControl control = controls.Find(c => c.Id == id);
            if (control == null) return false;
            control.ActiveValue = value;
            return true;
        }
    }
}
