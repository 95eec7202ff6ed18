// Stand-in for SKGL.Validate of the SKGL serial-key library (not served).
// The licence check stays in force: no key is ever valid, so IsValid is always false and
// nothing is read from a key (no features, no trial days, no dates).
using System;

namespace SKGL
{
    public class Validate
    {
        public Validate(SerialKeyConfiguration configuration)
        {
        }

        public string Key { get; set; }

        public string secretPhase { get; set; }

        public bool IsValid
        {
            get { return false; }
        }

        public bool[] Features { get; } = new bool[8];

        public int SetTime
        {
            get { return 0; }
        }

        public DateTime CreationDate
        {
            get { return DateTime.MinValue; }
        }

        public DateTime ExpireDate
        {
            get { return DateTime.MinValue; }
        }
    }
}
