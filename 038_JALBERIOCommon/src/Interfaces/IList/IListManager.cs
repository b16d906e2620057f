using System.Collections.Generic;

namespace JALBERIO.Common.Interfaces.IList
{
}
