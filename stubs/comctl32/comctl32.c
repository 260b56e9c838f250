/* Stand-in for the comctl32.dll drag-image calls of part 004 (ImageList_BeginDrag, DragEnter, DragMove, DragLeave, EndDrag).
 * The drag image is drawing only, and Mono's image lists have no native handle: nothing is drawn; the calls keep whether a drag is on and answer as comctl32 does. */
static int dragging;

int ImageList_BeginDrag(void *himlTrack, int iTrack, int dxHotspot, int dyHotspot)
{
	dragging = 1;
	return 1;
}

int ImageList_DragEnter(void *hwndLock, int x, int y)
{
	return dragging;
}

int ImageList_DragMove(int x, int y)
{
	return dragging;
}

int ImageList_DragLeave(void *hwndLock)
{
	return 1;
}

void ImageList_EndDrag(void)
{
	dragging = 0;
}
