/* Stand-in for the phone's native coredll.dll and aygshell.dll calls made in src/Utility.vb.
   Built twice, as libcoredll.so and libaygshell.so. Nothing is drawn or changed; every call
   reports success, FindWindow finds no task bar and ExtractIconEx finds no icon. */

typedef struct { unsigned char BlendOp, BlendFlags, SourceConstantAlpha, AlphaFormat; } BLENDFUNCTION;

/* A window is always in front (a dummy handle), so SHFullScreen gets called. */
void *GetForegroundWindow(void) { return (void *)1; }

void *FindWindow(const char *lpClassName, const char *lpWindowName) { return 0; }

int EnableWindow(void *hwnd, int bEnable) { return 1; }

int BitBlt(void *hdc, int nXDest, int nYDest, int nWidth, int nHeight,
           void *hdcSrc, int nXSrc, int nYSrc, int dwRop) { return 1; }

int AlphaBlend(void *hdcDest, int xDest, int yDest, int cxDest, int cyDest,
               void *hdcSrc, int xSrc, int ySrc, int cxSrc, int cySrc,
               BLENDFUNCTION blendFunction) { return 1; }

int ExtractIconEx(const char *szFileName, int nIconIndex, void **phiconLarge,
                  void **phiconSmall, unsigned int nIcons) { return 0; }

int DestroyIcon(void *hIcon) { return 1; }

int SHFullScreen(void *hwndRequester, int dwState) { return 1; }
