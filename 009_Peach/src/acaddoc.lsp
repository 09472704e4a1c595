;; Peach's AutoLISP, shipped beside Peach.dll: the host loads acaddoc.lsp of its support path into
;; each drawing at start-up.

;; (E_AddText point text height rotation justification): adds the text at the point, rotation in
;; radians, justification as a text's horizontal one (0 left, 1 centre, 2 right).
(defun E_AddText (pt tx h ang j)
  (entmake (list (cons 0 "TEXT") (cons 10 pt) (cons 11 pt) (cons 40 h) (cons 1 tx) (cons 50 ang) (cons 72 j)))
)
