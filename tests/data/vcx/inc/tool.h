#ifndef TOOL_H
#define TOOL_H

#ifdef __cplusplus
extern "C" {
#endif
int tool_legacy(void);
#ifdef __cplusplus
}
inline int tool_run() { return tool_legacy(); }
#endif

#endif
