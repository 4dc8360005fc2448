/* Stands in for comctl32.dll (Windows API): InitCommonControls, which 014 ManualToolTip calls.
 * Built as libcomctl32.so, which Mono loads for DllImport("comctl32.dll"). Nothing needs
 * registering here, so it does nothing. */
void InitCommonControls(void) {}
