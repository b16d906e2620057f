using System.Runtime.CompilerServices;

// The FX schedulers stand on the day-group grid and the fine-tuning dialog.
[assembly: InternalsVisibleTo("JALBERIO.FX.UI.Schedulers")]
