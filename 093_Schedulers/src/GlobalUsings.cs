global using JALBERIO.FX.UI.Schedulers;
global using JALBERIO.UI.Editors.Items.Schedulers;
