using System.Runtime.CompilerServices;

// 093's schedulers stand on the day-group grid and the fine-tuning dialog.
[assembly: InternalsVisibleTo("JALBERIO.FX.UI.Schedulers")]
